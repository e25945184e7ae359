' Builds a detail report in a ListView. It lays out columns by unit mode, writes the filter values
' into the header labels, runs one SQL union over vchitemref, and turns each result row into a
' list item. As it goes, it adds quantities into a footer totals array indexed by column position.
' Method-1 rows fill Qty, Price and Amount; every other row fills Adj. Qty and a running Pending
' figure, which starts from the order total carried on the first such row. The ReportReload flag
' and the CompanyInfo flags tmpentercnt and reportAbort coordinate repeated calls, and
' QuoteSqlText escapes the text filters placed inside quoted SQL literals.
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position. 0 is the party name, 1 the reference number, 2 the item
    ''' name, and 3 and 4 the from and to dates. 5 picks due date when it equals Due, else voucher
    ''' date. 6 is the unit mode, 7 the price switch, and 8 and 9 are numeric text spliced unquoted
    ''' into SQL comparisons. 10 is the MC name, 11 the bin name, and 12 to 16 the parameter codes.
    ''' ReportReload and Throw_Total_Footer are changed for the caller.
    ''' </summary>
    Public Sub loadSaleQuotationsPartyParaWiseDet(ByRef LableHading As Label,
                                    ByRef PrgressBar As ProgressBar,
                                    ByRef MastList As ListView,
                                    ByRef ReportFilters As ArrayList,
                                    ByRef Throw_Total_Footer() As String,
                                    ByRef Lbl_Header2 As Label,
                                    ByRef Lbl_Header3 As Label,
                                    ByRef Lbl_Header4 As Label,
                                    ByRef Lbl_Header5 As Label,
                                    ByRef Lbl_Footer1 As Label,
                                    ByRef Lbl_Footer2 As Label,
                                    ByRef Lbl_Footer3 As Label,
                                    ByRef Lbl_Footer4 As Label,
                                    ByRef SelectedMaster() As String,
                                    ByRef RefreshReport As CheckBox,
                                    ByRef ReportReload As Boolean)
        ' One-based count of rows reached, used only for the progress percentage.
        Dim ReportRowIndex As Integer


        ' Cell texts for one list row, indexed by column position; it is sized once below and
        ' reused for every row.
        Dim Throw_Display() As String
        Dim itm As ListViewItem
        ' Column position of the next cell while a row is built; it also picks the footer slot, so
        ' each total lands under the column it sums.
        Dim ColCount As Integer
        Dim mstcode As Long, mquery As String, mfltr As String
        ' A call made after a load has already run, with auto-refresh checked, only resets the
        ' flags and progress bar and returns, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so the next call with auto-refresh checked takes the early return
        ' above.
        ReportReload = True
        LableHading.Text = "Pending Sale Order Details"
        ' Both items and columns are cleared because the column set changes with unit mode, the
        ' price switch and the business defaults.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Receives the header and footer labels and the footer totals array before the columns are
        ' rebuilt; the row loop later adds into that same array by column index.
        setHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        setHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' These five columns are fixed in every layout, so the first unit block always starts at
        ' index 5.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

        ' In ALL mode each enabled unit gets a block of Unit, Qty, Adj. Qty and Pending Qty, plus
        ' Price and Amount when ReportFilters(7) is Y. With every option on, the layout reaches 23
        ' columns: 5 fixed plus three blocks of 6. The row loop repeats these conditions in the
        ' same order, so any change here must be mirrored there or cells shift under the wrong
        ' headers.
        If ReportFilters(6) = "ALL" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The alternate block appears only when AltQtyDecimal is True; the row loop and its
            ' footer totals test the same flag.
            If BusinessDefault.AltQtyDecimal = True Then
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Same rule for the sub block and SubUnitDecimal.
            If BusinessDefault.SubUnitDecimal = True Then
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
            ' Any mode other than ALL gets a single block. The query supplies the unit and qty1
            ' fields this block reads only for Main, Alternate or Sub, so ReportFilters(6) must be
            ' one of those here.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

        End If
        ' Both filter dates go through FormatCompanyDate when the company date type equals
        ' CompanyDateTypeCode; otherwise they are parsed with CDate and printed as day-month-year.
        If CompanyInfo.Comp_CompanyDateType = CompanyDateTypeCode Then
            Lbl_Header2.Text = "From : " & FormatCompanyDate(ReportFilters(3)) & " To : " & FormatCompanyDate(ReportFilters(4))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The bin name is shown only when bins are enabled, but the SQL below filters on the bin
        ' code in either case.
        If BusinessDefault.EnableBin = True Then

            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
        Else
            Lbl_Header3.Text = "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
        End If
        ' Party and MC names are shown as passed; the SQL turns the same names into codes through
        ' MasterName2Code.
        Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
        ' Gives indices 0 to 40. The widest layout uses 0 to 22: fixed 0-4, main 5-10, alternate
        ' 11-16 and sub 17-22 with prices on.
        ReDim Throw_Display(40)
        mstcode = -1
        Dim oRecordset As ADODB.Recordset
        Dim mfilter As String
        ' Only the reference number and the parameter codes sit inside quoted SQL literals, so
        ' only they pass through QuoteSqlText.
        Dim mRefNo As String = QuoteSqlText(ReportFilters(1))
        Dim mPara1 As String = QuoteSqlText(ReportFilters(12))
        Dim mPara2 As String = QuoteSqlText(ReportFilters(13))
        Dim mPara3 As String = QuoteSqlText(ReportFilters(14))
        Dim mPara4 As String = QuoteSqlText(ReportFilters(15))
        Dim mPara5 As String = QuoteSqlText(ReportFilters(16))
        ' mfilter uses the alias ip, so it is valid only inside the correlated subqueries. Its
        ' date basis must match the outer WHERE chosen further down, or the totals would cover a
        ' different range from the rows listed.
        If ReportFilters(5) = "Due" Then
            mfilter = " and ip.duedate>=" & CtoDBCnvDT(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & CtoDBCnvDT(CDate(ReportFilters(4)), 0, False) & ""
        Else
            mfilter = " and ip.dated>=" & CtoDBCnvDT(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & CtoDBCnvDT(CDate(ReportFilters(4)), 0, False) & ""
        End If

        ' Both halves of the union start with these nineteen columns plus series, Iname and pname.
        ' Those three are scalar subqueries on tran1 and master1, correlated through vchcode,
        ' itemcode and partycode, which are all grouped columns.
        mquery = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        mquery = mquery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        ' ALL emits three prefixed sets, mqty1/munit, aqty1/aunit and sqty1/sunit; a single mode
        ' emits qty1 and unit. The loop reads fields by these names, so the names produced here
        ' decide which loop branch can run.
        If ReportFilters(6) = "ALL" Then
            ' On order rows the quantity is not the row's own: the subquery is correlated only on
            ' itemcode and otherwise uses the fixed filter values. So every first-half row of one
            ' item shows the same sum, not narrowed by party, reference number or voucher. The tl
            ' and p columns are literal zeros here.
            mquery = mquery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' The unit name is found through the item's own master record, restricted to
            ' mastertype 6: v1 for main, v4 for alternate and v8 for sub, in every branch.
            mquery = mquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            mquery = mquery & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as aqty1,0 as tlaqty1,0 as paqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            mquery = mquery & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as sqty1,0 as tlsqty1,0 as psqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            mquery = mquery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as qty1,0 as tlqty1,0 as pqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            mquery = mquery & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as qty1,0 as tlqty1,0 as pqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            mquery = mquery & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as qty1,0 as tlqty1,0 as pqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt uses the same filter as the quantity subqueries, so on order rows Price is amt over
        ' that quantity; for example, amt 500 over quantity 20 shows 25.
        mquery = mquery & " (select sum(amount) from vchitemref as ip where ip.vchtype in(26)  and ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as amt,0 as tlamt"
        ' The outer date filter repeats mfilter's choice of duedate or dated, without the ip
        ' alias.
        If ReportFilters(5) = "Due" Then
            mquery = mquery & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(26)  and duedate>=" & CtoDBCnvDT(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CtoDBCnvDT(CDate(ReportFilters(4)), 0, False) & ""
        Else
            mquery = mquery & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(26)  and dated>=" & CtoDBCnvDT(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CtoDBCnvDT(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' ReportFilters(2) is converted with master type 6, the same type the unit lookups use for
        ' the item record.
        mquery = mquery & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        ' mfltr keeps a copy of the query at this point; only mquery is sent to the database.
        mfltr = mquery
        mquery = mfltr & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and para1='" & mPara1 & "' and para2='" & mPara2 & "' and para3='" & mPara3 & "' and para4='" & mPara4 & "' and para5='" & mPara5 & "'"
        ' Only order lines with exactly this reference number and refcode are listed.
        mquery = mquery & " and refno = '" & mRefNo & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' This half has no outer aggregate, so the GROUP BY acts like DISTINCT: lines agreeing on
        ' all nineteen columns collapse into one row.
        mquery = mquery & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5"
        ' UNION ALL keeps every row of both halves and takes its column names from the first
        ' select. The trailing ORDER BY sorts the combined result by date, voucher, item line and
        ' serial, so order and adjustment rows interleave by date. The loop's running Pending
        ' figure depends on this order.
        mquery = mquery & " union all "
        ' Second half: adjustment rows (method 2). qty1 (or mqty1/aqty1/sqty1) sums the method-2
        ' quantities of this row's own line. tl* repeats the first half's order total so each
        ' adjustment row carries it, and p* is the negated sum of all rows of that voucher. Each
        ' unit-mode branch must emit the same column names, in the same order, as the matching
        ' branch of the first half.
        mquery = mquery & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        mquery = mquery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "ALL" Then
            ' Here the quantity is an outer sum over the grouped line itself, unlike the
            ' correlated item total used in the first half.
            mquery = mquery & " sum(Mainqty) as mqty1,"
            ' The tl total uses the first half's quantity filter, except that vchtype in (26) is
            ' absent and only vchtype<>0 remains. The loop uses it as the starting order total
            ' only on the first adjustment row of the result.
            mquery = mquery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlmqty1,"
            mquery = mquery & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.refcode=" & ReportFilters(8) & "" & mfilter & " and ip.vchcode=vchitemref.vchcode) as pmqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            mquery = mquery & " sum(AltQty) as aqty1,"
            mquery = mquery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlaqty1,"
            mquery = mquery & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & mfilter & " and ip.vchcode=vchitemref.vchcode) as paqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            mquery = mquery & " sum(SubQty) as sqty1,"
            mquery = mquery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlsqty1,"
            mquery = mquery & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & mfilter & " and ip.vchcode=vchitemref.vchcode) as psqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            mquery = mquery & " sum(Mainqty) as qty1,"
            mquery = mquery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlqty1,"
            mquery = mquery & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & mfilter & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Alternate" Then
            mquery = mquery & " sum(AltQty) as qty1,"
            mquery = mquery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlqty1,"
            mquery = mquery & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & "" & mfilter & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

        ElseIf ReportFilters(6) = "Sub" Then
            mquery = mquery & " sum(SubQty) as qty1,"
            mquery = mquery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlqty1,"
            mquery = mquery & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.refcode=" & ReportFilters(8) & "" & mfilter & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
            mquery = mquery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        mquery = mquery & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.refcode=" & ReportFilters(8) & " and ip.method=2 " & mfilter & "  and ip.vchcode=vchitemref.vchcode) as amt,"
        ' tlamt uses the same filter as the tl quantities, so tlamt divided by a tl quantity gives
        ' the average order price used on adjustment rows; for example, 2500 over 100 gives 25.
        mquery = mquery & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mfilter & " ) as tlamt"
        If ReportFilters(5) = "Due" Then
            mquery = mquery & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and duedate>=" & CtoDBCnvDT(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CtoDBCnvDT(CDate(ReportFilters(4)), 0, False) & ""
        Else
            mquery = mquery & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & CtoDBCnvDT(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CtoDBCnvDT(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' Adjustment rows share only method 2, refcode, rectype and the date range with the
        ' filters; no item, party, MC, bin, parameter or reference number condition applies to
        ' them.
        mquery = mquery & " and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
        ' Although written after the second select, this ORDER BY sorts the whole union.
        mquery = mquery & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,vchcode,itemsrno,srno,refcode"

        ' Each unit keeps a first-row flag (c), the row's order total (o), the running Pending
        ' figure (n) and a temporary (t). The Alt names serve the main block, the Sub names the
        ' alternate block, the sAmt names the sub block and the Qty names single-unit mode.
        Dim cQty As Double = 0, oQty As Double = 0, nQty As Double = 0, tQty As Double = 0, cAlt As Double = 0
        Dim oAlt As Double = 0, nAlt As Double = 0, tAlt As Double = 0, cSub As Double = 0
        Dim oSub As Double = 0, nSub As Double = 0, tSub As Double = 0, csAmt As Double = 0
        Dim osAmt As Double = 0, nsAmt As Double = 0, tsAmt As Double = 0

        oRecordset = New ADODB.Recordset
        oRecordset = QueryExecutor.RunSqlQueryReturn(mquery, 1)
        ' Starts at 1 so the first row already counts toward the progress value.
        ReportRowIndex = 1
        While oRecordset.EOF = False
            ' Checked before each row. This method sets reportAbort True when it finishes, so the
            ' caller must clear it before a new load, or the loop stops at the first row.
            If CompanyInfo.reportAbort = True Then Exit While
            ' Percent of rows reached; with 4 records the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (ReportRowIndex / oRecordset.RecordCount) * 100
            ReportRowIndex = ReportRowIndex + 1
            ' The same array serves every row, so its entries are blanked before the row is
            ' filled; entries beyond the widest layout are never written.
            Throw_Display(0) = ""
            Throw_Display(1) = ""
            Throw_Display(2) = ""
            Throw_Display(3) = ""
            Throw_Display(4) = ""
            Throw_Display(5) = ""
            Throw_Display(6) = ""
            Throw_Display(7) = ""
            Throw_Display(8) = ""
            Throw_Display(9) = ""
            Throw_Display(10) = ""
            Throw_Display(11) = ""
            Throw_Display(12) = ""
            Throw_Display(13) = ""
            Throw_Display(14) = ""
            Throw_Display(15) = ""
            Throw_Display(16) = ""
            Throw_Display(17) = ""
            Throw_Display(18) = ""
            Throw_Display(19) = ""
            Throw_Display(20) = ""
            Throw_Display(21) = ""
            Throw_Display(22) = ""
            Throw_Display(23) = ""
            Throw_Display(24) = ""
            Throw_Display(25) = ""
            Throw_Display(12) = ""
            Throw_Display(27) = ""
            Throw_Display(28) = ""
            Throw_Display(29) = ""
            Throw_Display(30) = ""
            Throw_Display(31) = ""
            Throw_Display(32) = ""
            Throw_Display(33) = ""
            Throw_Display(34) = ""
            Throw_Display(35) = ""
            Throw_Display(36) = ""
            Throw_Display(37) = ""
            ColCount = 0
            ' Method-1 rows fill Qty and the optional Price and Amount; every other row is treated
            ' as an adjustment and fills Adj. Qty and Pending Qty.
            If oRecordset.Fields("method").Value = 1 Then
                ' A negative amt is flipped in the recordset row itself so that Price and Amount
                ' show positive; the quantity keeps its sign.
                If oRecordset.Fields("amt").Value < 0 Then
                    oRecordset.Fields("amt").Value = oRecordset.Fields("amt").Value * -1
                End If
                Throw_Display(ColCount) = oRecordset.Fields("refno").Value
                ColCount = ColCount + 1
                Throw_Display(ColCount) = Format(oRecordset.Fields("dated").Value, "dd-MM-yyyy")
                ColCount = ColCount + 1
                ' When vchcode is negative, the reference number stands in for the voucher number.
                If oRecordset.Fields("vchcode").Value < 0 Then
                    Throw_Display(ColCount) = Trim(oRecordset.Fields("refno").Value)
                    ColCount = ColCount + 1
                Else
                    Throw_Display(ColCount) = Trim(oRecordset.Fields("vchno").Value)
                    ColCount = ColCount + 1
                End If


                ' The Type column shows the short name of the row's vchtype.
                Throw_Display(ColCount) = MasterData.Vchtype2ShortName(oRecordset.Fields("vchtype").Value)
                ColCount = ColCount + 1
                Throw_Display(ColCount) = oRecordset.Fields("Iname").Value
                ColCount = ColCount + 1
                ' Cells are written in exactly the order of the header blocks, under the same ALL,
                ' AltQtyDecimal, SubUnitDecimal and price conditions.
                If ReportFilters(6) = "ALL" Then
                    Throw_Display(ColCount) = oRecordset.Fields("munit").Value
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("mqty1").Value, 2)
                    ' An empty footer slot is set to 0 before adding, so CDbl does not fail on it.
                    ' For example, in ALL mode Main Qty is index 6, so each order row's mqty1
                    ' accumulates in Throw_Total_Footer(6), rounded to two places after each
                    ' addition.
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("mqty1").Value), 2)
                    ColCount = ColCount + 1
                    ' Adj. Qty and Pending Qty stay blank on order rows; only adjustment rows fill
                    ' them.
                    Throw_Display(ColCount) = ""
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = ""
                    ColCount = ColCount + 1
                    If ReportFilters(7) = "Y" Then
                        ' Price is amt over this block's quantity. All three blocks divide the
                        ' same amt, so Price differs per unit while Amount repeats.
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value / oRecordset.Fields("mqty1").Value, 2)
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value, 2)
                        ColCount = ColCount + 1
                    End If
                    If BusinessDefault.AltQtyDecimal = True Then
                        Throw_Display(ColCount) = oRecordset.Fields("aunit").Value
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("aqty1").Value), 2)
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = ""
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = ""
                        ColCount = ColCount + 1
                        If ReportFilters(7) = "Y" Then
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value / oRecordset.Fields("aqty1").Value, 2)
                            ColCount = ColCount + 1
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value, 2)
                            ColCount = ColCount + 1
                        End If
                    End If
                    If BusinessDefault.SubUnitDecimal = True Then
                        Throw_Display(ColCount) = oRecordset.Fields("sunit").Value
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("sqty1").Value), 2)
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = ""
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = ""
                        ColCount = ColCount + 1
                        If ReportFilters(7) = "Y" Then
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value / oRecordset.Fields("sqty1").Value, 2)
                            ColCount = ColCount + 1
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value, 2)
                            ColCount = ColCount + 1
                        End If
                    End If
                Else
                    ' Reads unit and qty1, which exist only when ReportFilters(6) was Main,
                    ' Alternate or Sub.
                    Throw_Display(ColCount) = oRecordset.Fields("unit").Value
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("qty1").Value), 2)
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = ""
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = ""
                    ColCount = ColCount + 1
                    If ReportFilters(7) = "Y" Then
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value / oRecordset.Fields("qty1").Value, 2)
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("amt").Value, 2)
                        ColCount = ColCount + 1
                    End If
                End If

                ' One list item per result row; the first array entry becomes the item text and
                ' the rest become subitems.
                itm = New ListViewItem(Throw_Display)
                ' Tag packs vchcode, series and vchtype with semicolons and a trailing semicolon;
                ' for example, vchcode 125, series 3 and vchtype 26 give 125;3;26;.
                itm.Tag = oRecordset.Fields("vchcode").Value & ";" & oRecordset.Fields("series").Value & ";" & oRecordset.Fields("vchtype").Value & ";"
                MastList.Items.Add(itm)

            Else
                ' tlamt is made positive when present, so the price derived from it is not
                ' negative; a null tlamt is left as is.
                If Not IsDBNull(oRecordset.Fields("tlamt").Value) AndAlso oRecordset.Fields("tlamt").Value < 0 Then
                    oRecordset.Fields("tlamt").Value = oRecordset.Fields("tlamt").Value * -1
                End If
                Throw_Display(ColCount) = oRecordset.Fields("refno").Value
                ColCount = ColCount + 1
                Throw_Display(ColCount) = Format(oRecordset.Fields("dated").Value, "dd-MM-yyyy")
                ColCount = ColCount + 1
                If oRecordset.Fields("vchcode").Value < 0 Then
                    Throw_Display(ColCount) = Trim(oRecordset.Fields("refno").Value)
                    ColCount = ColCount + 1
                Else
                    Throw_Display(ColCount) = Trim(oRecordset.Fields("vchno").Value)
                    ColCount = ColCount + 1
                End If

                Throw_Display(ColCount) = MasterData.Vchtype2ShortName(oRecordset.Fields("vchtype").Value)
                ColCount = ColCount + 1
                Throw_Display(ColCount) = oRecordset.Fields("Iname").Value
                ColCount = ColCount + 1
                ' Adjustment rows leave Qty blank and put their quantity under Adj. Qty, one
                ' column right of where an order row puts its quantity.
                If ReportFilters(6) = "ALL" Then
                    Throw_Display(ColCount) = oRecordset.Fields("munit").Value
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = ""
                    ColCount = ColCount + 1
                    ' The adjustment quantity is shown and totalled as its absolute value, so the
                    ' Adj. Qty footer sums magnitudes whatever the stored sign.
                    If oRecordset.Fields("mqty1").Value < 0 Then
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("mqty1").Value * -1), 2)
                        ColCount = ColCount + 1
                    Else
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("mqty1").Value), 2)
                        ColCount = ColCount + 1
                    End If
                    ' Main-unit Pending uses oAlt, cAlt and nAlt as they stand; oAlt takes this
                    ' row's order total, or 0 when null.
                    If IsDBNull(oRecordset.Fields("tlmqty1").Value) Then oAlt = 0 Else oAlt = oRecordset.Fields("tlmqty1").Value
                    ' Only the first adjustment row in the whole result seeds the running figure
                    ' from its order total. Every later row adds its own signed quantity to the
                    ' previous figure, across vouchers and items, since the flag is never reset in
                    ' the loop. For example, tlmqty1 100 followed by rows with mqty1 -30 and -20
                    ' shows Pending 70, then 50.
                    If cAlt = 0 Then
                        nAlt = oAlt + oRecordset.Fields("mqty1").Value
                        cAlt = 1
                    Else
                        tAlt = nAlt + oRecordset.Fields("mqty1").Value
                        nAlt = tAlt
                    End If
                    ' Pending shows the absolute value of the running figure.
                    If nAlt < 0 Then
                        Throw_Display(ColCount) = RoundFormat(nAlt * -1, 2)
                        ColCount = ColCount + 1
                    Else
                        Throw_Display(ColCount) = RoundFormat(nAlt, 2)
                        ColCount = ColCount + 1
                    End If
                    ' When the tl quantity is null, Price and Amount stay blank but ColCount still
                    ' advances, so later blocks stay under their headers.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(oRecordset.Fields("tlmqty1").Value) Then Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlmqty1").Value, 2)
                        ColCount = ColCount + 1
                        ' Amount is the average order price times the signed running figure. With
                        ' tlamt 2500, tlmqty1 100 and nAlt 70 it shows 1750, and a negative
                        ' running figure gives a negative amount.
                        If Not IsDBNull(oRecordset.Fields("tlmqty1").Value) Then Throw_Display(ColCount) = RoundFormat((oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlmqty1").Value) * nAlt, 2)
                        ColCount = ColCount + 1
                    End If
                    ' The alternate block repeats the main logic with oSub, cSub and nSub, reading
                    ' aqty1, tlaqty1 and the shared tlamt.
                    If BusinessDefault.AltQtyDecimal = True Then
                        Throw_Display(ColCount) = oRecordset.Fields("aunit").Value
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = ""
                        ColCount = ColCount + 1
                        If oRecordset.Fields("aqty1").Value < 0 Then
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("aqty1").Value * -1), 2)
                            ColCount = ColCount + 1
                        Else
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("aqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If
                        If IsDBNull(oRecordset.Fields("tlaqty1").Value) Then oSub = 0 Else oSub = oRecordset.Fields("tlaqty1").Value
                        If cSub = 0 Then
                            nSub = oSub + oRecordset.Fields("aqty1").Value
                            cSub = 1
                        Else
                            tSub = nSub + oRecordset.Fields("aqty1").Value
                            nSub = tSub
                        End If
                        If nSub < 0 Then
                            Throw_Display(ColCount) = RoundFormat(nSub * -1, 2)
                            ColCount = ColCount + 1
                        Else
                            Throw_Display(ColCount) = RoundFormat(nSub, 2)
                            ColCount = ColCount + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(oRecordset.Fields("tlaqty1").Value) Then Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlaqty1").Value, 2)
                            ColCount = ColCount + 1
                            If Not IsDBNull(oRecordset.Fields("tlaqty1").Value) Then Throw_Display(ColCount) = RoundFormat((oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlaqty1").Value) * nSub, 2)
                            ColCount = ColCount + 1
                        End If
                    End If
                    ' The sub block repeats it with osAmt, csAmt and nsAmt, which hold sub
                    ' quantities despite their names.
                    If BusinessDefault.SubUnitDecimal = True Then
                        Throw_Display(ColCount) = oRecordset.Fields("sunit").Value
                        ColCount = ColCount + 1
                        Throw_Display(ColCount) = ""
                        ColCount = ColCount + 1
                        If oRecordset.Fields("sqty1").Value < 0 Then
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("sqty1").Value * -1), 2)
                            ColCount = ColCount + 1
                        Else
                            Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("sqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If
                        If IsDBNull(oRecordset.Fields("tlsqty1").Value) Then osAmt = 0 Else osAmt = oRecordset.Fields("tlsqty1").Value
                        If csAmt = 0 Then
                            nsAmt = osAmt + oRecordset.Fields("sqty1").Value
                            csAmt = 1
                        Else
                            tsAmt = nsAmt + oRecordset.Fields("sqty1").Value
                            nsAmt = tsAmt
                        End If
                        If nsAmt < 0 Then
                            Throw_Display(ColCount) = RoundFormat(nsAmt * -1, 2)
                            ColCount = ColCount + 1
                        Else
                            Throw_Display(ColCount) = RoundFormat(nsAmt, 2)
                            ColCount = ColCount + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(oRecordset.Fields("tlsqty1").Value) Then Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlsqty1").Value, 2)
                            ColCount = ColCount + 1
                            If Not IsDBNull(oRecordset.Fields("tlsqty1").Value) Then Throw_Display(ColCount) = RoundFormat((oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlsqty1").Value) * nsAmt, 2)
                            ColCount = ColCount + 1
                        End If
                    End If
                Else
                    ' Single-unit mode repeats the same adjustment logic on qty1 and tlqty1,
                    ' keeping its running figure in oQty, cQty and nQty.
                    Throw_Display(ColCount) = oRecordset.Fields("unit").Value
                    ColCount = ColCount + 1
                    Throw_Display(ColCount) = ""
                    ColCount = ColCount + 1
                    If oRecordset.Fields("qty1").Value < 0 Then
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("qty1").Value * -1), 2)
                        ColCount = ColCount + 1
                    Else
                        Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = RoundFormat(CDbl(Throw_Total_Footer(ColCount)) + CDbl(oRecordset.Fields("qty1").Value), 2)
                        ColCount = ColCount + 1
                    End If
                    If IsDBNull(oRecordset.Fields("tlqty1").Value) Then oQty = 0 Else oQty = oRecordset.Fields("tlqty1").Value
                    If cQty = 0 Then
                        nQty = oQty + oRecordset.Fields("qty1").Value
                        cQty = 1
                    Else
                        tQty = nQty + oRecordset.Fields("qty1").Value
                        nQty = tQty
                    End If
                    If nQty < 0 Then
                        Throw_Display(ColCount) = RoundFormat(nQty * -1, 2)
                        ColCount = ColCount + 1
                    Else
                        Throw_Display(ColCount) = RoundFormat(nQty, 2)
                        ColCount = ColCount + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ' tlamt was made positive above, so this Price is negative only when
                        ' tlqty1 is.
                        If Not IsDBNull(oRecordset.Fields("tlqty1").Value) Then Throw_Display(ColCount) = RoundFormat(oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlqty1").Value, 2)
                        ColCount = ColCount + 1
                        If Not IsDBNull(oRecordset.Fields("tlqty1").Value) Then Throw_Display(ColCount) = RoundFormat((oRecordset.Fields("tlamt").Value / oRecordset.Fields("tlqty1").Value) * nQty, 2)
                        ColCount = ColCount + 1
                    End If
                End If

                ' Adjustment rows get the same Tag format as order rows, taken from their own
                ' voucher.
                itm = New ListViewItem(Throw_Display)
                itm.Tag = oRecordset.Fields("vchcode").Value & ";" & oRecordset.Fields("series").Value & ";" & oRecordset.Fields("vchtype").Value & ";"
                MastList.Items.Add(itm)
            End If
            oRecordset.MoveNext()
        End While
        ' Reached after the loop ends, either at EOF or through the abort flag.
        oRecordset.Close()
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Sorting runs only after all rows are added; the key string names this report to
        ' SortingList.
        SortingList("SaleQuotationsPartyParaWisedet", MastList)
        ' These closing steps match the early return: tmpentercnt and reportAbort end True, the
        ' progress bar is hidden, and DoEvents lets pending UI messages run.
        CompanyInfo.tmpentercnt = True
        CompanyInfo.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Doubles every single quote so the value stays a single SQL string literal; for example, ab'c
    ''' becomes ab''c. Convert.ToString lets non-string filter entries pass through as text.
    ''' </summary>
    Private Function QuoteSqlText(ByVal value As Object) As String
        Return Replace(Convert.ToString(value), "'", "''")
    End Function

End Class
