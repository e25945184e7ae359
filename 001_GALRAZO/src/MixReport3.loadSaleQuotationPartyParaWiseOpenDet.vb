' Builds a pending-quantity listing for one party, item, reference number and set of para values,
' and fills a details ListView with it. It lays out the columns and header labels from
' ReportFilters first. It then concatenates one UNION ALL query: the first half returns method-1
' rows of vchtype 26 and the second half returns method-2 rows with correlated totals, and the
' whole result is sorted by date and voucher. The row loop turns method-1 records into quantity
' lines and method-2 records into adjustment lines that carry a running pending balance, and it
' adds each numeric cell into Throw_Total_Footer at that cell's column index. The module flags
' reportAbort and tmpentercnt, together with the caller's ReportReload, decide whether a call
' builds the report or only stops it.
Imports ADODB
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the date range, 5 the date field choice, 6 the unit mode, 7 the price switch, 8 refcode, 9
    ''' rectype, 10 MC name, 11 bin name, and 12 to 16 para1 to para5. Throw_Total_Footer is filled
    ''' by column index, so it must have at least as many entries as the widest layout has columns.
    ''' </summary>
    Public Sub loadSaleQuotationPartyParaWiseOpenDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                         ByRef Lbl_Header2 As Label, _
                                         ByRef Lbl_Header3 As Label, _
                                         ByRef Lbl_Header4 As Label, _
                                         ByRef Lbl_Header5 As Label, _
                                         ByRef Lbl_Footer1 As Label, _
                                         ByRef Lbl_Footer2 As Label, _
                                         ByRef Lbl_Footer3 As Label, _
                                         ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of records read so far, used only to work out the progress bar
        ' percentage.
        Dim tmp As Integer

        ' When the refresh box is ticked and an earlier call already set ReportReload, this call
        ' builds nothing. It raises reportAbort, which is the flag the row loop below checks to
        ' stop early, and it hides the progress bar. DoEvents lets the form repaint at once.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Marks that a build has started, so a later call made while the refresh box is ticked
            ' takes the stop branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Pending Sale Quotation Details"
            ' Items and columns are both cleared because the column layout depends on filters 6
            ' and 7 and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            reset_report_headers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            reset_report_headers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The order of the columns added here fixes the index of every cell. The row loop
            ' fills BlankCaption and Throw_Total_Footer through a running index I2 in this same
            ' order, so a column added, removed or moved here must be matched in both branches of
            ' the loop.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' ALL shows three unit groups (main, alternate, sub) side by side, and any other value
            ' shows a single group. With price on, ALL gives 23 columns (indexes 0 to 22) and 17
            ' without it; a single group gives 11 or 9.
            If ReportFilters(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Filter 7 equal to Y adds a Price and Amount pair after each unit group. The loop
                ' tests the same flag, so it fills these two cells only when the columns exist.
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
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If


            End If

            ' Under the M_D company date setting the range goes through Format_Date; otherwise
            ' both dates are parsed with CDate and shown as day-month-year separated by dashes.
            If Comp_CompanyDateType = M_D Then
                Lbl_Header2.Text = "From : " & Format_Date(ReportFilters(3)) & " To : " & Format_Date(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' The bin name appears only when bins are enabled. The para codes in filters 12 to 16
            ' are shown through MasterParameterCode2Name, while the query below compares the raw
            ' codes.
            If bc.EnableBin = True Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterParameterCode2Name(ReportFilters(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" & MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterParameterCode2Name(ReportFilters(16)) & ""
            End If
            ' The party and MC headers show filters 0 and 10 as given, with no lookup.
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            ' Row buffer of 41 cells (indexes 0 to 40) that is reused for every record; the widest
            ' layout uses indexes 0 to 22.
            Dim BlankCaption(40) As String
            ' Index of the next cell to fill; it is reset to 0 at the start of each record.
            Dim I2 As Integer
            Dim VchDateCondition As String
            ' Date filter that is appended to every correlated subquery on alias ip, so the totals
            ' use the same date field and range as the outer rows. It uses the due date when
            ' filter 5 is Due and the voucher date otherwise, and both ends of the range are
            ' inclusive.
            If ReportFilters(5) = "Due" Then
                VchDateCondition = " and ip.duedate>=" & Format_Date_Quote(CDate(ReportFilters(3))) & "  and ip.duedate<=" & Format_Date_Quote(CDate(ReportFilters(4))) & ""
            Else
                VchDateCondition = " and ip.dated>=" & Format_Date_Quote(CDate(ReportFilters(3))) & "  and ip.dated<=" & Format_Date_Quote(CDate(ReportFilters(4))) & ""
            End If
            ' Values that end up inside single quotes in the SQL are escaped once here. Filters 8
            ' and 9 and the codes from MasterName2Code are concatenated unquoted, so they must
            ' form valid SQL values by themselves.
            Dim RefNoText As String = EscapeSqlText(ReportFilters(1))
            Dim Para1Text As String = EscapeSqlText(ReportFilters(12))
            Dim Para2Text As String = EscapeSqlText(ReportFilters(13))
            Dim Para3Text As String = EscapeSqlText(ReportFilters(14))
            Dim Para4Text As String = EscapeSqlText(ReportFilters(15))
            Dim Para5Text As String = EscapeSqlText(ReportFilters(16))
            Dim str As String

            ' First half of the union: one row per distinct combination of the grouped columns
            ' among method-1, vchtype 26 rows that match every filter. series comes from tran1 by
            ' vchcode, and Iname and pname are the master1 names of the item and party codes.
            str = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            str = str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' In this half each quantity is a correlated subquery, not the row's own sum. It
            ' totals the column over all method-1, vchtype 26 rows in the date range that have the
            ' same item, MC, bin, refcode, rectype and paras, without matching refno, party or
            ' vchcode. The tl and p columns are constant 0 so that both halves have the same
            ' columns in the same order, which UNION ALL requires.
            If ReportFilters(6) = "ALL" Then
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Main unit name: the master1 name whose code sits in the v1 column of the item's
                ' master1 row with mastertype 6. The alternate and sub units below read v4 and v8
                ' in the same way.
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                            " and m.mastertype=" & 6 & "))as munit, "
                str = str & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as aqty1,0 as tlaqty1,0 as paqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                            " and m.mastertype=" & 6 & "))as aunit, "
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as sqty1,0 as tlsqty1,0 as psqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                            " and m.mastertype=" & 6 & "))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Main, Alternate and Sub each produce the single set qty1, tlqty1, pqty1 and
                ' unit, taken from Mainqty, AltQty or SubQty and from v1, v4 or v8. A filter 6
                ' value other than these three and ALL adds no quantity columns, and reading qty1
                ' or unit in the loop then raises an error because those fields do not exist.
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as qty1,0 as tlqty1,0 as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as unit, "
            End If
            ' In the first half, amt is the amount total of the same method-1 row set as the
            ' quantity subqueries, and tlamt is 0. The loop makes amt positive and divides it by
            ' the quantity to get the price.
            str = str & " (select sum(amount) from vchitemref as ip where ip.vchtype in(26) " & _
                            " and ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as amt,0 as tlamt"
            ' Outer row filter for the first half: method 1, vchtype 26 and the same inclusive
            ' range as VchDateCondition, applied to the unaliased table.
            If ReportFilters(5) = "Due" Then
                str = str & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & " " & _
                           " and vchtype in(26)  and duedate>=" & Format_Date_Quote(CDate(ReportFilters(3))) & "  and duedate<=" & Format_Date_Quote(CDate(ReportFilters(4))) & ""
            Else
                str = str & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & " " & _
                           " and vchtype in(26)  and dated>=" & Format_Date_Quote(CDate(ReportFilters(3))) & "  and dated<=" & Format_Date_Quote(CDate(ReportFilters(4))) & ""
            End If
            ' Item, MC, bin and party are looked up by name through MasterName2Code, with second
            ' argument 6, 11, 130 and 2 respectively.
            str = str & " and itemcode = " & MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterName2Code(ReportFilters(11), 130) & " "
            str = str & " and partycode = " & MasterName2Code(ReportFilters(0), 2) & " and para1='" & Para1Text & "' and para2='" & Para2Text & "' and para3='" & Para3Text & "' and para4='" & Para4Text & "' and para5='" & Para5Text & "'"
            str = str & " and refno = '" & RefNoText & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Grouping by every selected base column collapses rows that are identical in all of
            ' them into one line.
            str = str & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5"

            ' UNION ALL keeps every row from both halves. The ORDER BY at the end of the second
            ' half sorts the combined result, so method-1 and method-2 lines interleave by date
            ' and voucher.
            str = str & " union all "
            ' Second half: method-2 rows with the same party, item, MC, bin, refno, refcode,
            ' rectype and paras in the same date range, but without the vchtype 26 restriction.
            ' Unlike the first half, the plain quantity columns here are the group's own sums.
            str = str & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            str = str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                str = str & " sum(Mainqty) as mqty1,"
                ' tlmqty1 is the main-quantity total of all method-1 rows with a nonzero vchtype
                ' that match the item filters and the range. The loop uses it as the opening
                ' balance of the running pending main quantity.
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as tlmqty1,"
                ' pmqty1 is the negated main-quantity total of rows, of any method, that share
                ' this row's vchcode and match the same filters and range.
                str = str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.vchcode=vchitemref.vchcode" & VchDateCondition & ") as pmqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as munit, "

                ' The alternate and sub blocks repeat the main block with AltQty and SubQty. They
                ' give aqty1, tlaqty1, paqty1, aunit and sqty1, tlsqty1, psqty1, sunit, and each
                ' of these sets feeds its own running balance in the loop.
                str = str & " sum(AltQty) as aqty1,"
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as tlaqty1,"
                str = str & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.vchcode=vchitemref.vchcode" & VchDateCondition & ") as paqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as aunit, "

                str = str & " sum(SubQty) as sqty1,"
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                           " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                           " and ip.vchtype<>0    " & _
                           " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                           " and ip.method=1 " & VchDateCondition & " ) as tlsqty1,"
                str = str & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                           " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                           " and ip.vchtype<>0    " & _
                           " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                           " and ip.vchcode=vchitemref.vchcode" & VchDateCondition & ") as psqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Each single-unit mode repeats one block of the ALL case under the generic names
                ' qty1, tlqty1, pqty1 and unit, which are the names the loop's Else branches read.
                str = str & " sum(Mainqty) as qty1,"
                str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as tlqty1,"
                str = str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.vchcode=vchitemref.vchcode" & VchDateCondition & ") as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                          " and m.mastertype=" & 6 & "))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                str = str & " sum(AltQty) as qty1,"
                str = str & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=1 " & VchDateCondition & " ) as tlqty1,"
                str = str & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.vchcode=vchitemref.vchcode" & VchDateCondition & ") as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                  " and m.mastertype=" & 6 & "))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                str = str & " sum(SubQty) as qty1,"
                str = str & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                           " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                           " and ip.vchtype<>0    " & _
                           " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                           " and ip.method=1 " & VchDateCondition & " ) as tlqty1,"
                str = str & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & _
                           " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                           " and ip.vchtype<>0    " & _
                           " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                           " and ip.vchcode=vchitemref.vchcode" & VchDateCondition & ") as pqty1,"
                str = str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                           " and m.mastertype=" & 6 & "))as unit, "
            End If
            ' In the second half, amt is the negated amount total of method-2 rows that share this
            ' row's vchcode and match the filters and range.
            str = str & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                            " and ip.vchtype<>0    " & _
                            " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                            " and ip.method=2 " & VchDateCondition & " " & _
                            "  and ip.vchcode=vchitemref.vchcode) as amt,"
            ' tlamt is the amount total of all method-1 rows that match the item filters and
            ' range. It sums the same row set as the tl quantity columns, so both are null
            ' together when that set is empty. The price on adjustment lines is tlamt divided by
            ' the tl quantity.
            str = str & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  " & _
                            " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & MasterName2Code(ReportFilters(11), 130) & " " & _
                           " and ip.vchtype<>0    " & _
                           " and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & Para1Text & "' and ip.para2='" & Para2Text & "' and ip.para3='" & Para3Text & "' and ip.para4='" & Para4Text & "' and ip.para5='" & Para5Text & "' " & _
                           " and ip.method=1 " & VchDateCondition & " ) as tlamt"
            ' Outer filter for method-2 rows, with the same due-date or voucher-date choice as the
            ' first half.
            If ReportFilters(5) = "Due" Then
                str = str & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & _
                           " and duedate>=" & Format_Date_Quote(CDate(ReportFilters(3))) & "  and duedate<=" & Format_Date_Quote(CDate(ReportFilters(4))) & ""
            Else
                str = str & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & _
                           " and dated>=" & Format_Date_Quote(CDate(ReportFilters(3))) & "  and dated<=" & Format_Date_Quote(CDate(ReportFilters(4))) & ""
            End If
            str = str & " and itemcode = " & MasterName2Code(ReportFilters(2), 6) & " and mccode = " & MasterName2Code(ReportFilters(10), 11) & " and bincode=" & MasterName2Code(ReportFilters(11), 130) & " "
            str = str & " and partycode = " & MasterName2Code(ReportFilters(0), 2) & ""
            str = str & " and refno = '" & RefNoText & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & " and para1='" & Para1Text & "' and para2='" & Para2Text & "' and para3='" & Para3Text & "' and para4='" & Para4Text & "' and para5='" & Para5Text & "'"
            ' This ORDER BY applies to the whole union. The running pending balance in the loop
            ' depends on it, because adjustment lines are accumulated in date, vchcode, itemsrno,
            ' srno order.
            str = str & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,vchcode,itemsrno,srno,refcode"

            ' Running-balance state kept across all records. Qty1, AltQty1 and SubQty1 hold the
            ' current pending balance. T_Qty1, T_AltQty1 and T_SubQty1 are 0/1 flags that show
            ' whether the balance has been seeded. T_Qty2 and its siblings hold the current
            ' record's tl total, and Qty2 and its siblings are scratch sums. Every name is a
            ' Double because VB applies the trailing As to each name in the list.
            Dim Qty1, Qty2, T_Qty1, T_Qty2 As Double
            Dim AltQty1, AltQty2, T_AltQty1, T_AltQty2 As Double
            Dim SubQty1, SubQty2, T_SubQty1, T_SubQty2 As Double
            Qty1 = 0 : Qty2 = 0 : T_Qty1 = 0 : T_Qty2 = 0
            AltQty1 = 0 : AltQty2 = 0 : T_AltQty1 = 0 : T_AltQty2 = 0
            SubQty1 = 0 : SubQty2 = 0 : T_SubQty1 = 0 : T_SubQty2 = 0
            Dim RecordGoods As ADODB.Recordset
            RecordGoods = New ADODB.Recordset
            ' The query runs once, and the recordset it returns replaces the one created on the
            ' line above.
            RecordGoods = QueryExecutor.RunSqlQueryReturn(str, 1)
            ' Finally closes the recordset even when a field read or conversion throws. The
            ' exception still leaves the method, so the list settings and flags after End Try are
            ' not applied in that case.
            Try
            tmp = 1
            Do While RecordGoods.EOF = False
                ' No record is read unless reportAbort is False when the loop starts, and this
                ' method only ever sets it to True.
                If reportAbort = True Then Exit Do
                ' Percentage done from the one-based row count; for example, the 5th of 20 records
                ' gives 25.
                PrgressBar.Value = (tmp / RecordGoods.RecordCount) * 100
                tmp = tmp + 1
                ' The 38 leading cells are blanked for every record because the buffer is reused.
                ' Cells that a branch leaves unset, such as the price when the tl quantity is
                ' null, would otherwise show the previous record's value.
                BlankCaption(0) = ""
                BlankCaption(1) = ""
                BlankCaption(2) = ""
                BlankCaption(3) = ""
                BlankCaption(4) = ""
                BlankCaption(5) = ""
                BlankCaption(6) = ""
                BlankCaption(7) = ""
                BlankCaption(8) = ""
                BlankCaption(9) = ""
                BlankCaption(10) = ""
                BlankCaption(11) = ""
                BlankCaption(12) = ""
                BlankCaption(13) = ""
                BlankCaption(14) = ""
                BlankCaption(15) = ""
                BlankCaption(16) = ""
                BlankCaption(17) = ""
                BlankCaption(18) = ""
                BlankCaption(19) = ""
                BlankCaption(20) = ""
                BlankCaption(21) = ""
                BlankCaption(22) = ""
                BlankCaption(23) = ""
                BlankCaption(24) = ""
                BlankCaption(25) = ""
                BlankCaption(26) = ""
                BlankCaption(27) = ""
                BlankCaption(28) = ""
                BlankCaption(29) = ""
                BlankCaption(30) = ""
                BlankCaption(31) = ""
                BlankCaption(32) = ""
                BlankCaption(33) = ""
                BlankCaption(34) = ""
                BlankCaption(35) = ""
                BlankCaption(36) = ""
                BlankCaption(37) = ""
                I2 = 0
                ' Method-1 records come from the first half of the query and become quantity
                ' lines. The other records come from the second half and become adjustment lines.
                If RecordGoods.Fields("method").Value = 1 Then
                    ' A negative amount is made positive by writing the value back into the field
                    ' before the price and amount cells read it.
                    If RecordGoods.Fields("amt").Value < 0 Then RecordGoods.Fields("amt").Value = RecordGoods.Fields("amt").Value * (-1)
                    BlankCaption(I2) = RecordGoods.Fields("refno").Value
                    I2 = I2 + 1
                    BlankCaption(I2) = Format(RecordGoods.Fields("dated").Value, "dd-MM-yyyy")
                    I2 = I2 + 1
                    ' When vchcode is negative, the voucher-number column repeats the reference
                    ' number instead of showing vchno.
                    If RecordGoods.Fields("vchcode").Value < 0 Then
                        BlankCaption(I2) = Trim(RecordGoods.Fields("refno").Value)
                        I2 = I2 + 1
                    Else
                        BlankCaption(I2) = Trim(RecordGoods.Fields("vchno").Value)
                        I2 = I2 + 1
                    End If
                    BlankCaption(I2) = Vchtype2ShortName(RecordGoods.Fields("vchtype").Value)
                    I2 = I2 + 1
                    BlankCaption(I2) = RecordGoods.Fields("Iname").Value
                    I2 = I2 + 1

                    ' ALL layout of a quantity line: for each of the main, alternate and sub
                    ' groups, the unit, the quantity, two blank cells under the Adj. and Pending
                    ' headers, and then the price and amount when filter 7 is Y.
                    If ReportFilters(6) = "ALL" Then
                        BlankCaption(I2) = RecordGoods.Fields("munit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("mqty1").Value, 2)
                        ' Footer cells hold text, and a blank one is set to 0 first because CDbl
                        ' of an empty string throws. Each quantity is added to the footer cell of
                        ' its own column, and the running total is rounded to 2 places at each
                        ' step.
                        If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                        Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("mqty1").Value), 2)
                        I2 = I2 + 1

                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the positive amount divided by the group's quantity; for
                            ' example, amount 500 over quantity 20 gives 25. In ALL mode the same
                            ' amt serves as the amount of all three groups, so each group's Amount
                            ' footer receives it.
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value / RecordGoods.Fields("mqty1").Value, 2)
                            I2 = I2 + 1
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("amt").Value), 2)
                            I2 = I2 + 1
                        End If

                        BlankCaption(I2) = RecordGoods.Fields("aunit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                        Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("aqty1").Value), 2)
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If ReportFilters(7) = "Y" Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value / RecordGoods.Fields("aqty1").Value, 2)
                            I2 = I2 + 1
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("amt").Value), 2)
                            I2 = I2 + 1
                        End If


                        BlankCaption(I2) = RecordGoods.Fields("sunit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                        Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("sqty1").Value), 2)
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If ReportFilters(7) = "Y" Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value / RecordGoods.Fields("sqty1").Value, 2)
                            I2 = I2 + 1
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("amt").Value), 2)
                            I2 = I2 + 1
                        End If

                    Else
                        ' Single-unit quantity line: unit, qty1, blank Adj. and Pending cells, and
                        ' then the optional price and amount, filling indexes 5 to 10.
                        BlankCaption(I2) = RecordGoods.Fields("unit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                        Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("qty1").Value), 2)
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If ReportFilters(7) = "Y" Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value / RecordGoods.Fields("qty1").Value, 2)
                            I2 = I2 + 1
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("amt").Value), 2)
                            I2 = I2 + 1
                        End If

                    End If
                    ' Tag holds vchcode, series and vchtype in that order, each one followed by a
                    ' semicolon.
                    Dim lvitem As ListViewItem
                    lvitem = New ListViewItem(BlankCaption)
                    lvitem.Tag = RecordGoods.Fields("vchcode").Value & ";" & RecordGoods.Fields("series").Value & ";" & RecordGoods.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitem)
                Else
                    ' tlamt is made positive when it is present. When no method-1 rows match it
                    ' stays DBNull, and the price cells below are left blank because they are
                    ' guarded on the tl quantity, which is null in the same case.
                    If Not IsDBNull(RecordGoods.Fields("tlamt").Value) AndAlso RecordGoods.Fields("tlamt").Value < 0 Then RecordGoods.Fields("tlamt").Value = RecordGoods.Fields("tlamt").Value * (-1)
                    BlankCaption(I2) = RecordGoods.Fields("refno").Value
                    I2 = I2 + 1
                    BlankCaption(I2) = Format(RecordGoods.Fields("dated").Value, "dd-MM-yyyy")
                    I2 = I2 + 1
                    If RecordGoods.Fields("vchcode").Value < 0 Then
                        BlankCaption(I2) = Trim(RecordGoods.Fields("refno").Value)
                        I2 = I2 + 1
                    Else
                        BlankCaption(I2) = Trim(RecordGoods.Fields("vchno").Value)
                        I2 = I2 + 1
                    End If
                    BlankCaption(I2) = Vchtype2ShortName(RecordGoods.Fields("vchtype").Value)
                    I2 = I2 + 1
                    BlankCaption(I2) = RecordGoods.Fields("Iname").Value
                    I2 = I2 + 1

                    ' ALL layout of an adjustment line: for each group, the unit, a blank Qty
                    ' cell, the group's quantity made positive under Adj. Qty, the running pending
                    ' balance made positive, and then the price and amount.
                    If ReportFilters(6) = "ALL" Then
                        BlankCaption(I2) = RecordGoods.Fields("munit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        ' Only the adjustment that is displayed and totalled is made positive; the
                        ' running balance below uses the signed mqty1.
                        If RecordGoods.Fields("mqty1").Value < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("mqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("mqty1").Value * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("mqty1").Value), 2)
                            I2 = I2 + 1
                        End If
                        ' When no method-1 rows match, the tl total is null and the balance is
                        ' seeded with 0.
                        If IsDBNull(RecordGoods.Fields("tlmqty1").Value) = True Then T_Qty2 = 0 Else T_Qty2 = RecordGoods.Fields("tlmqty1").Value
                        ' The first adjustment line of the whole run seeds the balance with the tl
                        ' total plus its own signed quantity and sets the flag. Each later line
                        ' adds its signed quantity to the carried balance. For example, tlmqty1 of
                        ' 100 followed by adjustments of -30 and -20 shows pending 70 and then 50.
                        ' The flag is not reset inside the loop, so later records' tl totals do
                        ' not reseed the balance.
                        If T_Qty1 = 0 Then Qty1 = T_Qty2 + RecordGoods.Fields("mqty1").Value : T_Qty1 = 1 Else Qty2 = Qty1 + RecordGoods.Fields("mqty1").Value : Qty1 = Qty2
                        ' The pending cell shows the absolute value of the balance.
                        If Qty1 < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster((Qty1 * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster((Qty1), 2)
                            I2 = I2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price is tlamt divided by the tl quantity, and amount is that price
                            ' times the signed balance; for example, 1000 over 50 gives 20, and a
                            ' balance of 30 gives 600. When the tl quantity is null both cells
                            ' stay blank but I2 still advances, which keeps later cells under
                            ' their headers, and the footer cell keeps only its 0 default.
                            If Not IsDBNull(RecordGoods.Fields("tlmqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlmqty1").Value, 2)
                            I2 = I2 + 1
                            If Not IsDBNull(RecordGoods.Fields("tlmqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlmqty1").Value) * Qty1, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            If Not IsDBNull(RecordGoods.Fields("tlmqty1").Value) Then Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlmqty1").Value) * Qty1), 2)
                            I2 = I2 + 1
                        End If

                        BlankCaption(I2) = RecordGoods.Fields("aunit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If RecordGoods.Fields("aqty1").Value < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("aqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("aqty1").Value * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("aqty1").Value), 2)
                            I2 = I2 + 1
                        End If
                        ' The alternate group repeats the main group's steps with its own balance
                        ' AltQty1 and flag T_AltQty1, so the three balances advance independently
                        ' of each other.
                        If IsDBNull(RecordGoods.Fields("tlaqty1").Value) = True Then T_AltQty2 = 0 Else T_AltQty2 = RecordGoods.Fields("tlaqty1").Value
                        If T_AltQty1 = 0 Then AltQty1 = T_AltQty2 + RecordGoods.Fields("aqty1").Value : T_AltQty1 = 1 Else AltQty2 = AltQty1 + RecordGoods.Fields("aqty1").Value : AltQty1 = AltQty2
                        If AltQty1 < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster((AltQty1 * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster((AltQty1), 2)
                            I2 = I2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(RecordGoods.Fields("tlaqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlaqty1").Value, 2)
                            I2 = I2 + 1
                            If Not IsDBNull(RecordGoods.Fields("tlaqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlaqty1").Value) * AltQty1, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            If Not IsDBNull(RecordGoods.Fields("tlaqty1").Value) Then Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlaqty1").Value) * AltQty1), 2)
                            I2 = I2 + 1
                        End If

                        BlankCaption(I2) = RecordGoods.Fields("sunit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If RecordGoods.Fields("sqty1").Value < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("sqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("sqty1").Value * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("sqty1").Value), 2)
                            I2 = I2 + 1
                        End If
                        ' The sub group follows the same pattern with SubQty1 and T_SubQty1.
                        If IsDBNull(RecordGoods.Fields("tlsqty1").Value) = True Then T_SubQty2 = 0 Else T_SubQty2 = RecordGoods.Fields("tlsqty1").Value
                        If T_SubQty1 = 0 Then SubQty1 = T_SubQty2 + RecordGoods.Fields("sqty1").Value : T_SubQty1 = 1 Else SubQty2 = SubQty1 + RecordGoods.Fields("sqty1").Value : SubQty1 = SubQty2
                        If SubQty1 < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster((SubQty1 * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster((SubQty1), 2)
                            I2 = I2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(RecordGoods.Fields("tlsqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlsqty1").Value, 2)
                            I2 = I2 + 1
                            If Not IsDBNull(RecordGoods.Fields("tlsqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlsqty1").Value) * SubQty1, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            If Not IsDBNull(RecordGoods.Fields("tlsqty1").Value) Then Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlsqty1").Value) * SubQty1), 2)
                            I2 = I2 + 1
                        End If
                    Else

                        ' Single-unit adjustment line at indexes 5 to 10. It uses Qty1 and T_Qty1
                        ' as its balance whichever of Main, Alternate or Sub was chosen.
                        BlankCaption(I2) = RecordGoods.Fields("unit").Value
                        I2 = I2 + 1
                        BlankCaption(I2) = ""
                        I2 = I2 + 1
                        If RecordGoods.Fields("qty1").Value < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("qty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("qty1").Value * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl(RecordGoods.Fields("qty1").Value), 2)
                            I2 = I2 + 1
                        End If
                        If IsDBNull(RecordGoods.Fields("tlqty1").Value) = True Then T_Qty2 = 0 Else T_Qty2 = RecordGoods.Fields("tlqty1").Value
                        If T_Qty1 = 0 Then Qty1 = T_Qty2 + RecordGoods.Fields("qty1").Value : T_Qty1 = 1 Else Qty2 = Qty1 + RecordGoods.Fields("qty1").Value : Qty1 = Qty2
                        If Qty1 < 0 Then
                            BlankCaption(I2) = ToDoubleRoundMaster((Qty1 * (-1)), 2)
                            I2 = I2 + 1
                        Else
                            BlankCaption(I2) = ToDoubleRoundMaster((Qty1), 2)
                            I2 = I2 + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(RecordGoods.Fields("tlqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster(RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlqty1").Value, 2)
                            I2 = I2 + 1
                            If Not IsDBNull(RecordGoods.Fields("tlqty1").Value) Then BlankCaption(I2) = ToDoubleRoundMaster((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlqty1").Value) * Qty1, 2)
                            If Len(Trim(Throw_Total_Footer(I2))) = 0 Then Throw_Total_Footer(I2) = 0
                            If Not IsDBNull(RecordGoods.Fields("tlqty1").Value) Then Throw_Total_Footer(I2) = ToDoubleRoundMaster(CDbl(Throw_Total_Footer(I2)) + CDbl((RecordGoods.Fields("tlamt").Value / RecordGoods.Fields("tlqty1").Value) * Qty1), 2)
                            I2 = I2 + 1
                        End If
                    End If
                    Dim lvitem As ListViewItem
                    lvitem = New ListViewItem(BlankCaption)
                    lvitem.Tag = RecordGoods.Fields("vchcode").Value & ";" & RecordGoods.Fields("series").Value & ";" & RecordGoods.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitem)
                End If
                ' MoveNext sits outside both branches, so each record of either method advances
                ' the cursor once.
                RecordGoods.MoveNext()
            Loop
            Finally
                RecordGoods.Close()
            End Try
            ' The details view, grid lines and full-row selection are applied after the list is
            ' filled.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' A normal build ends in the same state as the stop branch at the top: both flags are
            ' True and the progress bar is hidden. DoEvents lets the form process pending messages
            ' before the method returns.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()


        End If

    End Sub

    ''' <summary>
    ''' Doubles each single quote so that the value can sit inside a single-quoted SQL literal; for
    ''' example, it's becomes it''s.
    ''' </summary>
    Private Function EscapeSqlText(ByVal Value As Object) As String
        Return Convert.ToString(Value).Replace("'", "''")
    End Function

End Class
