' Builds a pending sale order detail listing in a ListView for one party, item, reference and set
' of five parameter codes, driven by the positional ReportFilters list.
' loadSaleOrdersPartyParaWiseDet either cancels a running load, when refresh is ticked and
' ReportReload is already True, or lays out the columns and header labels, builds one UNION ALL
' query over vchitemref and walks the recordset. Order rows (method 1) show the total ordered
' quantity. Adjustment rows (method 2) show the adjusted quantity and a running pending balance.
' Quantity totals build up in Throw_Total_Footer by column index, and AppGlobals.reportAbort both
' stops the row loop and is set on exit.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 the date basis ("Due" uses duedate, anything else the voucher
    ''' date), 6 the unit mode ("All", "Main", "Alternate" or "Sub"), 7 "Y" to add Price and Amount
    ''' columns, 8 reference code, 9 record type, 10 MC name, 11 bin name, and 12 to 16 the five
    ''' parameter codes. ReportReload is written back to the caller, which decides whether the next
    ''' call reloads or cancels.
    ''' </summary>
    Public Sub loadSaleOrdersPartyParaWiseDet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Row buffer for one ListView item, where slot k is column k. The widest layout, All with
        ' prices, uses 23 columns (5 fixed plus three unit groups of 6), well inside the 41 slots.
        ' Unused trailing slots still become empty subitems that have no column to show in.
        Dim ListArr(40) As String
        Dim SlNo As Long = -1
        Dim itm As System.Windows.Forms.ListViewItem
        ' Index of the next column to fill. Every write to ListArr and Throw_Total_Footer goes
        ' through it, so its increments must match the column layout built below exactly, or
        ' values land under the wrong header and footer.
        Dim ColCntr As Integer

        ' Cancel path: a refresh request while a load is already flagged sets the abort flag that
        ' the row loop checks, hides the progress bar and pumps messages so the change is drawn.
        ' No list data is touched, and the shared tail at the end still runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks a load as started. Because the parameter is ByRef the caller sees True, so the
            ' next call with RefreshReport ticked takes the cancel branch instead of reloading.
            ReportReload = True

            LableHading.Text = "Pending Sale Order Details"
            ' Rows and columns are cleared before rebuilding, so column indexes start again at 0
            ' and stay aligned with the ListArr and footer indexes used in the loop.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Total receives the header and footer labels and the footer array before any column
            ' or row is added, so the footer sums below start from whatever Throw_Total_Footer
            ' holds after these calls.
            Total(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Total(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Five fixed columns, at indexes 0 to 4, come first in every layout, so the quantity
            ' columns always start at index 5.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' In All mode each unit (main, alternate, sub) gets a group of Unit, Ord. Qty, Adj.
            ' Qty and Pending Qty, plus Price and Amount when filter 7 is "Y". With prices the
            ' groups sit at 5..10, 11..16 and 17..22. Without prices they sit at 5..8, 9..12 and
            ' 13..16.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode gets a single group at indexes 5 to 8, or 5 to 10 with
                ' prices. The query supplies its unit and qty fields only for Main, Alternate and
                ' Sub, so filter 6 must hold one of those names for the loop's field reads to find
                ' them.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            '------------------------------Start Get Header Date Filter Type----------------------------------
            If AppGlobals.Comp_CompanyDateType = DateType_AccountingYear Then
                ' Accounting-year companies show both bounds through Ch_Year. Otherwise the filter
                ' strings are parsed with CDate and printed as day-month-year, so filters 3 and 4
                ' must be valid date strings.
                Lbl_Header2.Text = "From : " & Ch_Year((ReportFilters(3))) & " To : " & Ch_Year((ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            '------------------------------End Get Header Date Filter Type----------------------------------------


            If AppConfig.EnableBin = True Then
                ' Parameter codes from filters 12 to 16 are turned back into names for the
                ' caption. The bin name appears only when bins are enabled, although the query
                ' filters on the bin code either way.
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            End If

            ' The party and MC names are shown as entered in the filters, not as resolved codes.
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            SlNo = -1
            ' DueDatefilter is the date window applied inside the correlated subqueries (alias
            ' ip), so their sums cover the same period as the outer rows. Filter 5 "Due" ranges on
            ' duedate, and any other value ranges on the voucher date.
            Dim DueDatefilter As String = ""
            If ReportFilters(5) = "Due" Then
                DueDatefilter = " and ip.duedate>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                DueDatefilter = " and ip.dated>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Text values are embedded inside quoted SQL literals, so each single quote is
            ' doubled; the & "" turns a Nothing entry into an empty string first. Example: a
            ' reference number A'1 becomes A''1 in the query.
            Dim RefNoFilter As String = Replace(ReportFilters(1) & "", "'", "''")
            Dim Para1Filter As String = Replace(ReportFilters(12) & "", "'", "''")
            Dim Para2Filter As String = Replace(ReportFilters(13) & "", "'", "''")
            Dim Para3Filter As String = Replace(ReportFilters(14) & "", "'", "''")
            Dim Para4Filter As String = Replace(ReportFilters(15) & "", "'", "''")
            Dim Para5Filter As String = Replace(ReportFilters(16) & "", "'", "''")
            ' CLng raises an error on a non-numeric entry, so filters 8 and 9 must hold numbers.
            ' Both are embedded unquoted in every condition below.
            Dim RefCodeFilter As Long = CLng(ReportFilters(8))
            Dim RecTypeFilter As Long = CLng(ReportFilters(9))
            ' First half of the UNION ALL covers the order lines. Each row carries its key
            ' columns, plus the series from tran1 and the item and party names from master1, each
            ' looked up by code.
            Dim Query As String = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Query = Query & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' mqty1 is not this line's own quantity. It sums Mainqty over every method 1 row
                ' of voucher type 12 for the same item, MC, bin, reference code and five
                ' parameters inside the date window, so each order row shows that combined ordered
                ' total. tlmqty1 and pmqty1 are fixed at 0 here so that the column list lines up
                ' with the adjustment half.
                Query = Query & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The munit name is the master1 name whose code sits in the item record's v1
                ' column (mastertype 6). The aunit name uses v4 and the sunit name uses v8.
                Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                Query = Query & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as aqty1,0 as tlaqty1,0 as paqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                Query = Query & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as sqty1,0 as tlsqty1,0 as psqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Single-unit modes reuse the All expressions but alias them qty1, tlqty1, pqty1
                ' and unit, so the row loop reads one set of names whichever unit was chosen.
                Query = Query & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as qty1,0 as tlqty1,0 as pqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then

                Query = Query & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as qty1,0 as tlqty1,0 as pqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then

                Query = Query & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as qty1,0 as tlqty1,0 as pqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums amount under the same conditions as the ordered quantity, so the loop can
            ' divide one by the other to get an average price. tlamt is 0 in this half.
            Query = Query & " (select sum(amount) from vchitemref as ip where ip.vchtype in(12)  and ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The outer order rows use the same date basis as DueDatefilter, but applied to
                ' vchitemref's own columns rather than the ip alias.
                Query = Query & "  from vchitemref where  method=1 and rectype = " & RecTypeFilter & "  and vchtype in(12)  and duedate>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Query = Query & "  from vchitemref where  method=1 and rectype = " & RecTypeFilter & "  and vchtype in(12)  and dated>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            End If

            ' Names from filters 2, 10, 11 and 0 are converted to codes. Item, MC, bin, party, the
            ' five parameters, reference number, reference code and record type must then all
            ' match exactly for a row to appear.
            Query = Query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " " & ""
            Query = Query & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and para1='" & Para1Filter & "' and para2='" & Para2Filter & "' and para3='" & Para3Filter & "' and para4='" & Para4Filter & "' and para5='" & Para5Filter & "'" & ""
            Query = Query & " and refno = '" & RefNoFilter & "' and refcode =" & RefCodeFilter & "  and rectype = " & RecTypeFilter & "" & ""

            ' Grouping on every selected key column collapses exact duplicate rows, and the
            ' correlated subqueries are evaluated per group.
            Query = Query & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5"

            ' Both halves have the same column names in the same order. Each result row is
            ' therefore either an order row (method 1) or an adjustment row (method 2), and the
            ' loop branches on method.
            Query = Query & " union all "

            ' Second half covers the adjustment rows (method 2) of any voucher type. They are
            ' filtered only by date window, reference code and record type, not by party, item or
            ' parameters.
            Query = Query & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Query = Query & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Adjustment quantity is the sum of the method 2 rows on the same voucher line under
                ' the reference code, with no item filter.
                Query = Query & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as mqty1,"
                ' tlmqty1 repeats the first half's ordered total for this adjustment row's item,
                ' with MC, bin and parameters taken from the filters. The loop uses it as the
                ' opening balance of the running pending quantity.
                Query = Query & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlmqty1,"

                ' pmqty1 negates the Mainqty sum over all rows of the same voucher under the
                ' reference code, whatever their method. The alternate and sub groups build paqty1
                ' and psqty1 the same way.
                Query = Query & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeFilter & " and ip.refcode=" & RefCodeFilter & "" & DueDatefilter & " and ip.vchcode=vchitemref.vchcode) as pmqty1,"

                Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                ' The alternate and sub groups repeat the main pattern: adjusted quantity per
                ' voucher line, ordered total as the opening balance, and the negated voucher sum,
                ' each on their own quantity column.
                Query = Query & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as aqty1,"
                Query = Query & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlaqty1,"
                Query = Query & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & "" & DueDatefilter & " and ip.vchcode=vchitemref.vchcode) as paqty1,"

                Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                Query = Query & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as sqty1,"
                Query = Query & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlsqty1,"
                Query = Query & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & "" & DueDatefilter & " and ip.vchcode=vchitemref.vchcode) as psqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then

                Query = Query & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                Query = Query & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlqty1,"
                Query = Query & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & "" & DueDatefilter & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                Query = Query & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                Query = Query & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlqty1,"
                Query = Query & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & "" & DueDatefilter & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Query = Query & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                Query = Query & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlqty1,"
                Query = Query & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeFilter & " and ip.refcode=" & RefCodeFilter & "" & DueDatefilter & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                Query = Query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' For adjustment rows, amt is the negated sum of method 2 amounts on the whole
            ' voucher. tlamt sums the ordered amount under the same conditions as tlmqty1, which
            ' gives the price the loop uses for the pending value.
            Query = Query & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & RecTypeFilter & "  and ip.refcode=" & RefCodeFilter & " and ip.method=2 " & DueDatefilter & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            Query = Query & " (select sum(amount) from vchitemref as ip where ip.rectype = " & RecTypeFilter & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & RefCodeFilter & " and ip.para1='" & Para1Filter & "' and ip.para2='" & Para2Filter & "' and ip.para3='" & Para3Filter & "' and ip.para4='" & Para4Filter & "' and ip.para5='" & Para5Filter & "'  and ip.method=1 " & DueDatefilter & " ) as tlamt"
            If ReportFilters(5) = "Due" Then
                ' Adjustment rows are selected with the same date basis and window as the order
                ' rows.
                Query = Query & "  from vchitemref where method=2 and rectype = " & RecTypeFilter & " and duedate>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Query = Query & "  from vchitemref where method=2 and rectype = " & RecTypeFilter & " and dated>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            End If

            Query = Query & " and refcode =" & RefCodeFilter & "  and rectype = " & RecTypeFilter & "" & ""

            ' The ORDER BY applies to the combined result, so order and adjustment rows interleave
            ' by date, then voucher, item line and sub line. The running pending balances in the
            ' loop depend on this order.
            Query = Query & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,vchcode,itemsrno,srno,refcode"

            ' Running-balance state for the adjustment rows. TMQTY, AQTY, SQTY and TORMQTY act as
            ' 0/1 flags that mark the main, alternate, sub or single-unit balance as seeded, while
            ' TOQTY, ORAQTY, ORSQTY and TMPDBL1 hold the balances. They are set once per call and
            ' carry across every adjustment row, not per item or reference.
            Dim TORMQTY As Double = 0
            Dim TMQTY As Double = 0
            Dim TBMQTY As Double = 0
            Dim TOQTY As Double = 0
            Dim TCQTY As Double = 0
            Dim TBQTY As Double = 0

            Dim TMPDBL1 As Double = 0
            Dim TMPDBL2 As Double = 0
            Dim ORAQTY As Double = 0
            Dim AQTY As Double = 0
            Dim BAQTY As Double = 0
            Dim TMPADBL2 As Double = 0

            Dim ORSQTY As Double = 0
            Dim SQTY As Double = 0
            Dim BSQTY As Double = 0
            Dim TMPSDBL2 As Double = 0

            Dim RS As ADODB.Recordset
            RS = New ADODB.Recordset
            ' The query goes through QueryExecutor. RS is then read forward with MoveNext until
            ' EOF and closed once the loop ends.
            RS = QueryExecutor.RunSqlQueryReturn(Query, 1)

            ' RecCnt counts the rows handled. Progress is RecCnt as a percentage of RecordCount,
            ' so row 3 of 12 sets the bar to 25 and the last row sets it to 100.
            RecCnt = 1
            While RS.EOF = False
                ' AppGlobals.reportAbort is checked before each row. Both the cancel branch and
                ' the end of this method set it True, so if it is still True when a load reaches
                ' this loop, no rows are listed.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = RecCnt / RS.RecordCount * 100
                RecCnt = RecCnt + 1


                ' Slots are blanked for each row because ListArr is reused. Cells a layout skips,
                ' such as Adj. and Pending on order rows or Ord. Qty on adjustment rows, must read
                ' empty rather than keep the previous row's text.
                ListArr(0) = ""
                ListArr(1) = ""
                ListArr(2) = ""
                ListArr(3) = ""
                ListArr(4) = ""
                ListArr(5) = ""
                ListArr(6) = ""
                ListArr(7) = ""
                ListArr(8) = ""
                ListArr(9) = ""
                ListArr(10) = ""
                ListArr(11) = ""
                ListArr(12) = ""
                ListArr(13) = ""
                ListArr(14) = ""
                ListArr(15) = ""
                ListArr(16) = ""
                ListArr(17) = ""
                ListArr(18) = ""
                ListArr(19) = ""
                ListArr(20) = ""
                ListArr(21) = ""
                ListArr(22) = ""
                ListArr(23) = ""
                ListArr(24) = ""
                ListArr(25) = ""
                ListArr(12) = ""
                ListArr(27) = ""
                ListArr(28) = ""
                ListArr(29) = ""
                ListArr(30) = ""
                ListArr(31) = ""
                ListArr(32) = ""
                ListArr(33) = ""
                ListArr(34) = ""
                ListArr(35) = ""
                ListArr(36) = ""
                ListArr(37) = ""

                ColCntr = 0


                ' Order row (method 1): the fixed columns come first, then the ordered quantity
                ' and the optional price and amount for each unit group. The adjustment and
                ' pending cells stay empty.
                If RS.Fields("method").Value = 1 Then
                    ' A negative amount has its sign flipped in the recordset field itself, so
                    ' every later read of amt for this row sees the positive value.
                    If RS.Fields("amt").Value < 0 Then
                        RS.Fields("amt").Value = RS.Fields("amt").Value * -1
                    End If
                    ListArr(ColCntr) = RS.Fields("refno").Value
                    ColCntr = ColCntr + 1

                    If AppGlobals.Comp_CompanyDateType = DateType_AccountingYear Then
                        ListArr(ColCntr) = Ch_Year(RS.Fields("dated").Value)
                    Else
                        ListArr(ColCntr) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColCntr = ColCntr + 1
                    ' A negative vchcode shows the reference number in the Vch. No. column instead
                    ' of the voucher number.
                    If RS.Fields("vchcode").Value < 0 Then
                        ListArr(ColCntr) = Trim(RS.Fields("refno").Value)
                        ColCntr = ColCntr + 1
                    Else
                        ListArr(ColCntr) = Trim(RS.Fields("vchno").Value)
                        ColCntr = ColCntr + 1
                    End If
                    ListArr(ColCntr) = MasterData.Vchtype2ShortName(RS.Fields("vchtype").Value)

                    ColCntr = ColCntr + 1
                    ListArr(ColCntr) = RS.Fields("Iname").Value
                    ColCntr = ColCntr + 1
                    If ReportFilters(6) = "All" Then
                        ListArr(ColCntr) = RS.Fields("munit").Value
                        ColCntr = ColCntr + 1
                        ' In All mode the ordered main quantity lands at index 6 (Main Ord. Qty),
                        ' and the footer entry at that same index holds its running column total.
                        ListArr(ColCntr) = Value2Amount(RS.Fields("mqty1").Value, 2)

                        ' Footer cells are strings. A blank cell is first set to 0 so CDbl can
                        ' parse it, then the row value is added and stored back through
                        ' Value2Amount with 2. Example: a footer of 10 plus an mqty1 of 5.5 stores
                        ' Value2Amount(15.5, 2).
                        If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                        Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("mqty1").Value), 2)

                        ColCntr = ColCntr + 1
                        ' Adj. Qty and Pending Qty are left empty on order rows.
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the amount divided by the ordered quantity: amt 5000 over
                            ' mqty1 50 gives 100, and Amount repeats amt. The alternate and sub
                            ' groups divide the same amt by aqty1 and sqty1, so each group's price
                            ' is expressed in its own unit.
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value / RS.Fields("mqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value, 2)
                            ColCntr = ColCntr + 1
                        End If
                        ' With prices the alternate group starts at index 11 and the sub group at
                        ' 17. Without prices they start at 9 and 13, matching the headers added
                        ' above.
                        ListArr(ColCntr) = RS.Fields("aunit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = Value2Amount(RS.Fields("aqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                        Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("aqty1").Value), 2)

                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        If ReportFilters(7) = "Y" Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value / RS.Fields("aqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value, 2)
                            ColCntr = ColCntr + 1
                        End If
                        ListArr(ColCntr) = RS.Fields("sunit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = Value2Amount(RS.Fields("sqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                        Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("sqty1").Value), 2)

                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        If ReportFilters(7) = "Y" Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value / RS.Fields("sqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value, 2)
                            ColCntr = ColCntr + 1
                        End If
                    Else
                        ' Single-unit modes fill indexes 5 to 8, or 5 to 10 with prices, from unit
                        ' and qty1, with the ordered total going to index 6 and its footer.
                        ListArr(ColCntr) = RS.Fields("unit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = Value2Amount(RS.Fields("qty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                        Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("qty1").Value), 2)

                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        If ReportFilters(7) = "Y" Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value / RS.Fields("qty1").Value, 2)
                            ColCntr = ColCntr + 1
                            ListArr(ColCntr) = Value2Amount(RS.Fields("amt").Value, 2)
                            ColCntr = ColCntr + 1
                        End If
                    End If
                    ' ListViewItem takes the whole 41-slot array. The Tag packs vchcode, series
                    ' and vchtype, each followed by a semicolon, for example "1052;3;12;".
                    itm = New System.Windows.Forms.ListViewItem(ListArr)
                    itm.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("series").Value & ";" & RS.Fields("vchtype").Value & ";"

                    MastList.Items.Add(itm)

                Else
                    ' Adjustment row: tlamt is made positive when present, so the pending value
                    ' uses a positive price. A NULL tlamt, meaning no matching order rows, is left
                    ' unchanged.
                    If Not IsDBNull(RS.Fields("tlamt").Value) AndAlso RS.Fields("tlamt").Value < 0 Then
                        RS.Fields("tlamt").Value = RS.Fields("tlamt").Value * -1
                    End If
                    ListArr(ColCntr) = RS.Fields("refno").Value
                    ColCntr = ColCntr + 1
                    If AppGlobals.Comp_CompanyDateType = DateType_AccountingYear Then
                        ListArr(ColCntr) = Ch_Year(RS.Fields("dated").Value)
                    Else
                        ListArr(ColCntr) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ColCntr = ColCntr + 1
                    If RS.Fields("vchcode").Value < 0 Then
                        ListArr(ColCntr) = Trim(RS.Fields("refno").Value)
                        ColCntr = ColCntr + 1
                    Else
                        ListArr(ColCntr) = Trim(RS.Fields("vchno").Value)
                        ColCntr = ColCntr + 1
                    End If
                    ListArr(ColCntr) = MasterData.Vchtype2ShortName(RS.Fields("vchtype").Value)
                    ColCntr = ColCntr + 1
                    ListArr(ColCntr) = RS.Fields("Iname").Value
                    ColCntr = ColCntr + 1
                    ' Ord. Qty is blank on adjustment rows. In All mode with prices the adjusted
                    ' main quantity goes to index 7 and the running pending balance to index 8.
                    If ReportFilters(6) = "All" Then
                        ListArr(ColCntr) = RS.Fields("munit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        ' The adjusted quantity is shown and totalled as an absolute value. An
                        ' adjustment of -20 reads 20 and adds 20 to the footer at index 7.
                        If RS.Fields("mqty1").Value < 0 Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("mqty1").Value * -1), 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(RS.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("mqty1").Value), 2)

                            ColCntr = ColCntr + 1
                        End If

                        ' A NULL tlmqty1, meaning no matching order rows for this item, gives an
                        ' opening balance of 0.
                        If IsDBNull(RS.Fields("tlmqty1").Value) Then
                            TBMQTY = 0
                        Else
                            TBMQTY = RS.Fields("tlmqty1").Value
                        End If
                        ' The first adjustment row seeds the balance with the ordered total plus
                        ' its signed adjustment, and each later row adds its own adjustment.
                        ' Example: tlmqty1 100 and a first mqty1 of -30 give 70, then a next mqty1
                        ' of -20 gives 50.
                        If TMQTY = 0 Then
                            TOQTY = TBMQTY + RS.Fields("mqty1").Value
                            TMQTY = 1
                        Else
                            TCQTY = TOQTY + RS.Fields("mqty1").Value
                            TOQTY = TCQTY
                        End If

                        ' Pending is shown without its sign, so balances of -15 and 15 both read
                        ' 15.
                        If TOQTY < 0 Then
                            ListArr(ColCntr) = Value2Amount(TOQTY * -1, 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(TOQTY, 2)
                            ColCntr = ColCntr + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price is the ordered amount over the ordered quantity, and Amount is
                            ' that price times the signed balance TOQTY. Example: tlamt 5000,
                            ' tlmqty1 100 and TOQTY 50 give 50 and 2500. Both cells stay blank
                            ' when tlmqty1 is NULL.
                            If Not IsDBNull(RS.Fields("tlmqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlmqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            If Not IsDBNull(RS.Fields("tlmqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlmqty1").Value * TOQTY, 2)
                            ColCntr = ColCntr + 1
                        End If
                        ListArr(ColCntr) = RS.Fields("aunit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        ' The alternate group repeats the main pattern, with the adjusted quantity
                        ' at index 13 and the pending balance at 14 when prices are shown, or 11
                        ' and 12 without.
                        If RS.Fields("aqty1").Value < 0 Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("aqty1").Value * -1), 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(RS.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("aqty1").Value), 2)

                            ColCntr = ColCntr + 1
                        End If
                        If IsDBNull(RS.Fields("tlaqty1").Value) Then
                            BAQTY = 0
                        Else
                            BAQTY = RS.Fields("tlaqty1").Value
                        End If
                        ' The alternate balance is seeded once from tlaqty1 plus the first aqty1,
                        ' then advanced by each later aqty1, in the same way as TOQTY.
                        If AQTY = 0 Then
                            ORAQTY = BAQTY + RS.Fields("aqty1").Value
                            AQTY = 1
                        Else
                            TMPADBL2 = ORAQTY + RS.Fields("aqty1").Value
                            ORAQTY = TMPADBL2
                        End If
                        If ORAQTY < 0 Then
                            ListArr(ColCntr) = Value2Amount(ORAQTY * -1, 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(ORAQTY, 2)
                            ColCntr = ColCntr + 1
                        End If
                        If ReportFilters(7) = "Y" Then

                            If Not IsDBNull(RS.Fields("tlaqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlaqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            If Not IsDBNull(RS.Fields("tlaqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlaqty1").Value * ORAQTY, 2)
                            ColCntr = ColCntr + 1
                        End If
                        ' The sub group puts the adjusted quantity at index 19 and the pending
                        ' balance at 20 with prices, or 15 and 16 without, keeping its balance in
                        ' ORSQTY seeded from tlsqty1.
                        ListArr(ColCntr) = RS.Fields("sunit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        If RS.Fields("sqty1").Value < 0 Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("sqty1").Value * -1), 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(RS.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("sqty1").Value), 2)

                            ColCntr = ColCntr + 1
                        End If

                        If IsDBNull(RS.Fields("tlsqty1").Value) Then
                            BSQTY = 0
                        Else
                            BSQTY = RS.Fields("tlsqty1").Value
                        End If
                        If SQTY = 0 Then
                            ORSQTY = BSQTY + RS.Fields("sqty1").Value
                            SQTY = 1
                        Else
                            TMPSDBL2 = ORSQTY + RS.Fields("sqty1").Value
                            ORSQTY = TMPSDBL2
                        End If
                        If ORSQTY < 0 Then
                            ListArr(ColCntr) = Value2Amount(ORSQTY * -1, 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(ORSQTY, 2)
                            ColCntr = ColCntr + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The sub price uses tlamt over tlsqty1. The same tlamt also serves
                            ' the main and alternate groups, so each group's price is per its own
                            ' unit.
                            If Not IsDBNull(RS.Fields("tlsqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlsqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            If Not IsDBNull(RS.Fields("tlsqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlsqty1").Value * ORSQTY, 2)
                            ColCntr = ColCntr + 1
                        End If
                    Else
                        ' Single-unit adjustment row: unit at 5, a blank Ord. Qty at 6, the
                        ' adjusted quantity at 7, pending at 8, and price and amount at 9 and 10
                        ' when shown.
                        ListArr(ColCntr) = RS.Fields("unit").Value
                        ColCntr = ColCntr + 1
                        ListArr(ColCntr) = ""
                        ColCntr = ColCntr + 1
                        If RS.Fields("qty1").Value < 0 Then
                            ListArr(ColCntr) = Value2Amount(RS.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("qty1").Value * -1), 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(RS.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColCntr))) = 0 Then Throw_Total_Footer(ColCntr) = 0
                            Throw_Total_Footer(ColCntr) = Value2Amount(CDbl(Throw_Total_Footer(ColCntr)) + CDbl(RS.Fields("qty1").Value), 2)

                            ColCntr = ColCntr + 1
                        End If

                        If IsDBNull(RS.Fields("tlqty1").Value) Then
                            TBQTY = 0
                        Else
                            TBQTY = RS.Fields("tlqty1").Value
                        End If
                        ' TORMQTY flags the seeding of TMPDBL1, which carries the single-unit
                        ' pending balance in the same way TOQTY does for the main group.
                        If TORMQTY = 0 Then
                            TMPDBL1 = TBQTY + RS.Fields("qty1").Value
                            TORMQTY = 1
                        Else
                            TMPDBL2 = TMPDBL1 + RS.Fields("qty1").Value
                            TMPDBL1 = TMPDBL2
                        End If
                        If TMPDBL1 < 0 Then
                            ListArr(ColCntr) = Value2Amount(TMPDBL1 * -1, 2)
                            ColCntr = ColCntr + 1
                        Else
                            ListArr(ColCntr) = Value2Amount(TMPDBL1, 2)
                            ColCntr = ColCntr + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price is tlamt over tlqty1, and Amount multiplies it by the signed
                            ' TMPDBL1. A negative balance therefore gives a negative amount even
                            ' though the Pending cell shows the balance unsigned.
                            If Not IsDBNull(RS.Fields("tlqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlqty1").Value, 2)
                            ColCntr = ColCntr + 1
                            If Not IsDBNull(RS.Fields("tlqty1").Value) Then ListArr(ColCntr) = Value2Amount(RS.Fields("tlamt").Value / RS.Fields("tlqty1").Value * TMPDBL1, 2)
                            ColCntr = ColCntr + 1
                        End If
                    End If
                    itm = New System.Windows.Forms.ListViewItem(ListArr)
                    ' The Tag uses the same vchcode;series;vchtype; layout as order rows.
                    itm.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("series").Value & ";" & RS.Fields("vchtype").Value & ";"

                    MastList.Items.Add(itm)

                End If
                ' MoveNext runs after every row of either kind. An Exit While on abort is the only
                ' way out of the loop before EOF.
                RS.MoveNext()
            End While
            ' Close runs whichever way the loop ended, at EOF or on abort.
            RS.Close()
        End If

        ' Both branches reach this tail. The list switches to details view with grid lines and
        ' full-row selection, and SaveSeqNo is then called with the key
        ' "SaleOrdersPartyParaWisedet" and the list.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call SaveSeqNo("SaleOrdersPartyParaWisedet", MastList)

        ' Finishing sets the same flags as the cancel path and hides the progress bar. With
        ' ReportReload left True, a later call with RefreshReport ticked is treated as a cancel,
        ' and the abort flag must be cleared before another load can list any rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets pending UI messages run, so the hidden progress bar and the filled list
        ' are drawn before control returns.
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
