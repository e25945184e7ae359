' Builds a pending report in a ListView for one item, one party and one reference, read from
' vchitemref. Rows of method 1 fill the ordered-quantity columns. Rows of method 2 fill the
' adjusted columns and carry a running pending balance. The method first lays out the columns from
' the unit and price filters. It then builds one UNION ALL query whose two halves return the same
' column list, and walks the recordset once. Each row's cells go into a reused string array, and
' numeric cells are added into the caller's Throw_Total_Footer at the same column index. The ByRef
' ReportReload flag, the refresh checkbox and the AppGlobals flags decide whether a call rebuilds
' the list or only stops and tidies up.
Partial Public Class MixReport2

    ''' <summary>
    ''' Pending Internal Challan Item-Wise Details
    ''' </summary>
    Public Sub loadPendingInternalChallanItemwisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Row counter for the progress bar. It starts at 1 and is read before being incremented,
        ' so the first row already reports a share above zero.
        Dim ReportRowNo As Integer
        ' A ticked refresh box together with a report that is already built means no rebuild. The
        ' call only raises the abort and enter flags, hides the progress bar and lets pending
        ' window messages run, so the current list stays as it is. The list settings after End If
        ' are applied in both cases.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded here means that the next call with the refresh box
            ' ticked takes the first branch instead of rebuilding.
            ReportReload = True
            Dim vchtypeset As String
            ' The first half of the query picks up only method 1 rows whose vchtype is in this
            ' comma list, which is spliced into an IN clause. The method 2 half has no vchtype
            ' list.
            vchtypeset = "11,4,39"
            LableHading.Text = "Pending Internal Challan Item-Wise Details"
            ' Both items and columns are removed before rebuilding. The column count depends on
            ' filters 6 and 7 and can differ from the previous report.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These six leading columns are the same in every layout and take cell indexes 0 to 5
            ' of prefix_str. The quantity cells always start at index 6.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' Filter 6 picks the unit layout. With All, the main, alternate and sub units each get
            ' four columns, plus a Price after each group when filter 7 is Y, and one Amount after
            ' the sub group. The widest case is 22 columns, indexes 0 to 21. Any other value gives
            ' one group of four, plus Price and Amount when filter 7 is Y.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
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
                ' This single-group layout serves Main, Alternate and Sub alike. Only the SQL
                ' differs, in which quantity and unit it returns under the aliases qty1 and unit.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The header shows the range in the company's calendar: through ToBS when the date
            ' type is CompDate_BS, otherwise as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompDate_BS Then
                Lbl_Header2.Text = "From : " & ToBS(ReportFilters(3)) & " To : " & ToBS(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Dim dtfilter As String
            Dim RS As ADODB.Recordset
            Dim strqrygrp As String
            Dim prefix_str() As String
            Dim J As Integer
            Dim lastJ As Long
            ' Running-balance locals. The main group keeps the fetched total in tlmqty1 and uses
            ' tlmqty as scratch. The alternate, sub and single-unit groups do the reverse: the
            ' fetched total goes into tlaqty, tlsqty or tlqty, and tlaqty1, tlsqty1 or tlqty1
            ' serve as scratch.
            Dim tlmqty1, tlaqty1, tlsqty1, mqty1, tlmqty, pmqty, aqty1, tlaqty, paqty, sqty1, tlsqty, psqty As Double
            Dim tlqty1, qty1, tlqty, pqty As Double
            Dim amt As Double
            ' dtfilter is appended inside the summing subqueries. Their sums then cover the same
            ' date range, on the same date column, as the outer rows, and Due switches both to
            ' duedate. FromDate supplies the SQL text for each bound.
            If ReportFilters(5) = "Due" Then
                dtfilter = " and ip.duedate>=" & FromDate(CDate(ReportFilters(3)), 0, False) & " and ip.duedate<=" & FromDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                dtfilter = " and ip.dated>=" & FromDate(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & FromDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            Dim refcodeval As Long
            Dim rectypeval As Long
            ' CLng throws if filter 8 or 9 is not numeric text. The two values are spliced into
            ' the SQL as plain numbers, both in the outer filters and in every subquery.
            refcodeval = CLng(ReportFilters(8))
            rectypeval = CLng(ReportFilters(9))
            ' prefix_str gets indexes 0 to 40, more than the 22 cells of the widest layout. One
            ' array is reused for every row.
            ReDim prefix_str(40)
            lastJ = -1
            ' First half of the UNION ALL, the ordered rows. Each output row is one group of the
            ' GROUP BY key. The series, item name and party name come from correlated lookups in
            ' tran1 and master1 keyed on the row's vchcode, itemcode and partycode.
            strqrygrp = "select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            strqrygrp = strqrygrp & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' Which quantity columns are returned depends on filter 6. All returns the main,
            ' alternate and sub sums under separate aliases, each followed by two zero
            ' placeholders and a unit name. Main, Alternate and Sub each return one sum as qty1
            ' and its unit as unit. The SQL adds quantity and unit columns only for these four
            ' values.
            If ReportFilters(6) = "All" Then

                ' These totals cover the method 1 rows of the item in the current row's voucher with
                ' this refcode and rectype in the date range. They are not limited to the row's party
                ' or reference.
                strqrygrp = strqrygrp & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " & _
                                                "" & dtfilter & ")" & " as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master1 name whose code is stored in the item's v1 field,
                ' checked with mastertype 6. The alternate and sub units below read v4 and v8 the
                ' same way. A null result leaves the unit cell blank in the loop.
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as munit, "
                strqrygrp = strqrygrp & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as aqty1,0 as tlaqty1,0 as paqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as aunit, "
                strqrygrp = strqrygrp & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as sqty1,0 as tlsqty1,0 as psqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Whichever unit is chosen, the sum is returned as qty1, so the loop reads the
                ' same field names for Main, Alternate and Sub.
                strqrygrp = strqrygrp & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                 & dtfilter & ")" & " as qty1,0 as tlqty1,0 as pqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                strqrygrp = strqrygrp & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as qty1,0 as tlqty1,0 as pqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                strqrygrp = strqrygrp & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                               " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                               " and ip.vchtype<>0 " & _
                                               "    and ip.refcode=" & refcodeval & " " & _
                                               " and ip.method=1 " _
                                               & dtfilter & ")" & " as qty1,0 as tlqty1,0 as pqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as unit, "
            End If

            ' In this half, amt is the sum of method 1 amounts for the item in the row's voucher,
            ' and the loop uses its absolute value. tlamt is a constant 0 because ordered rows
            ' never read it.
            strqrygrp = strqrygrp & " (select sum(amount) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as amt,0 as tlamt"
            ' Outer filter for ordered rows: method 1, the given rectype, a vchtype in vchtypeset,
            ' and the date range on duedate or dated according to filter 5.
            If ReportFilters(5) = "Due" Then
                strqrygrp = strqrygrp & "  from vchitemref where  method=1 and rectype = " & rectypeval & "  and vchtype in(" & vchtypeset & ")  and duedate>=" & FromDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & FromDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                strqrygrp = strqrygrp & "  from vchitemref where  method=1 and rectype = " & rectypeval & "  and vchtype in(" & vchtypeset & ")  and dated>=" & FromDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & FromDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' MasterName2Code turns the item and party names into codes for comparison. refno is
            ' compared as text, with each apostrophe doubled so that it stays inside the SQL
            ' string literal.
            strqrygrp = strqrygrp & " and itemcode = " & clsmst.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            strqrygrp = strqrygrp & " and partycode = " & clsmst.MasterName2Code(ReportFilters(0), 11, 0) & ""
            strqrygrp = strqrygrp & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & refcodeval & "  and rectype = " & rectypeval & ""
            ' vchcode is part of the GROUP BY key, so all rows of one voucher collapse into one
            ' report line. The correlated sums are likewise taken per voucher.
            strqrygrp = strqrygrp & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype"

            ' The second half returns the same columns in the same order, so UNION ALL lines them
            ' up. The aliases of the first half name the fields the loop reads.
            strqrygrp = strqrygrp & " union all "
            strqrygrp = strqrygrp & " select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            strqrygrp = strqrygrp & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            If ReportFilters(6) = "All" Then
                ' Adjustment rows negate the summed method 2 quantity of the row's voucher. If
                ' that stored sum is -30, the field returns 30. The loop shows its absolute value
                ' and then flips the sign again before adding it to the balance.
                strqrygrp = strqrygrp & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                               " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=2 " _
                                                & dtfilter & ")" & " as mqty1,"
                ' tlmqty1 has no vchcode condition. It is therefore the item's method 1 main
                ' quantity over all vouchers with this refcode and rectype in the date range. The
                ' loop uses it as the opening figure of the running balance and as the price
                ' divisor.
                strqrygrp = strqrygrp & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlmqty1,"
                strqrygrp = strqrygrp & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & "" & ")" & " as pmqty1,"
                ' Unit names are looked up exactly as in the first half, so the munit, aunit and
                ' sunit cells read the same for ordered and adjustment rows.
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as munit, "
                strqrygrp = strqrygrp & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                              " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                               " and ip.vchtype<>0 " & _
                                               "    and ip.refcode=" & refcodeval & " " & _
                                               " and ip.method=2 " _
                                               & dtfilter & ")" & " as aqty1,"
                ' Same whole-item total as tlmqty1, taken over altqty. The loop reads it as the
                ' opening alternate balance and the alternate price divisor.
                strqrygrp = strqrygrp & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlaqty1,"
                strqrygrp = strqrygrp & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & "" & ")" & " as paqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as aunit, "
                strqrygrp = strqrygrp & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                             " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                               " and ip.vchtype<>0 " & _
                                               "    and ip.refcode=" & refcodeval & " " & _
                                               " and ip.method=2 " _
                                               & dtfilter & ")" & " as sqty1,"
                strqrygrp = strqrygrp & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlsqty1,"
                strqrygrp = strqrygrp & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & "" & ")" & " as psqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Main, Alternate and Sub each return the negated method 2 sum as qty1 and the
                ' item's method 1 total across vouchers as tlqty1. The single-unit part of the
                ' loop relies on both aliases.
                strqrygrp = strqrygrp & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                            " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                              " and ip.vchtype<>0 " & _
                                              "    and ip.refcode=" & refcodeval & " " & _
                                              " and ip.method=2 " _
                                              & dtfilter & ")" & " as qty1,"
                strqrygrp = strqrygrp & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlqty1,"
                strqrygrp = strqrygrp & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & "" & ")" & " as pqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                strqrygrp = strqrygrp & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                               " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=2 " _
                                                & dtfilter & ")" & " as qty1,"
                strqrygrp = strqrygrp & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlqty1,"
                strqrygrp = strqrygrp & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & "" & ")" & " as pqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                strqrygrp = strqrygrp & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                               " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=2 " _
                                                & dtfilter & ")" & " as qty1,"
                strqrygrp = strqrygrp & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlqty1,"
                strqrygrp = strqrygrp & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & "" & ")" & " as pqty1,"
                strqrygrp = strqrygrp & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                              " and m.mastertype=6))as unit, "
            End If

            ' In this half, amt is the negated method 2 amount of the voucher. tlamt is the item's
            ' method 1 amount across vouchers. Adjustment rows read only tlamt, as the base of
            ' their price.
            strqrygrp = strqrygrp & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & " " & _
                                        " and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode " & _
                                        " and ip.vchtype<>0 " & _
                                        "    and ip.refcode=" & refcodeval & " " & _
                                        " and ip.method=2 " _
                                        & dtfilter & ")" & " as amt,"
            strqrygrp = strqrygrp & " (select sum(amount) from vchitemref as ip where  ip.rectype = " & rectypeval & " " & _
                                                " and ip.itemcode=vchitemref.itemcode " & _
                                                " and ip.vchtype<>0 " & _
                                                "    and ip.refcode=" & refcodeval & " " & _
                                                " and ip.method=1 " _
                                                & dtfilter & ")" & " as tlamt"

            ' Unlike the first half, the outer filter for adjustment rows has no vchtype list. The
            ' method, rectype, date, item, party and reference conditions are otherwise the same.
            If ReportFilters(5) = "Due" Then
                strqrygrp = strqrygrp & "  from vchitemref where method=2 and rectype = " & rectypeval & " " & " and duedate>=" & FromDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & FromDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                strqrygrp = strqrygrp & "  from vchitemref where method=2 and rectype = " & rectypeval & " and dated>=" & FromDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & FromDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            strqrygrp = strqrygrp & " and itemcode = " & clsmst.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            strqrygrp = strqrygrp & " and partycode = " & clsmst.MasterName2Code(ReportFilters(0), 11, 0) & ""
            strqrygrp = strqrygrp & " and refno = '" & Replace(ReportFilters(1) & "", "'", "''") & "' and refcode = " & refcodeval & "  and rectype = " & rectypeval & ""
            ' The sort is by dated, then refno, then method. Method 1 rows therefore come before
            ' method 2 rows with the same date and reference, and adjustment rows arrive in date
            ' order. The running balance below is accumulated in that order.
            strqrygrp = strqrygrp & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,vchtype order by dated,refno,method"

            ' The running figures and the first-row flags pmqty, paqty, psqty and pqty all start
            ' at 0 on each build, so no balance carries over from an earlier call.
            amt = 0
            tlmqty1 = 0
            mqty1 = 0
            tlmqty = 0
            pmqty = 0
            aqty1 = 0
            tlaqty1 = 0
            tlaqty = 0
            paqty = 0
            sqty1 = 0
            tlsqty1 = 0
            tlsqty = 0
            psqty = 0
            tlqty1 = 0
            qty1 = 0
            tlqty = 0
            pqty = 0
            RS = New ADODB.Recordset
            RS = clsqry.RunSqlQueryReturn(strqrygrp, 1)
            ReportRowNo = 1
            ' AppGlobals.reportAbort is read before each row, and the loop stops at the first row
            ' where it is True; rows already added stay in the list. This method sets the flag
            ' True at its end and never sets it False, so it has to be False on entry for any row
            ' to appear.
            Do While RS.EOF <> True
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Progress is the 1-based row number divided by RecordCount, as a percentage. With
                ' 4 records the bar reads 25, 50, 75 and 100.
                PrgressBar.Value = ReportRowNo / RS.RecordCount * 100
                ReportRowNo = ReportRowNo + 1
                ' Cells 0 to 37 are blanked before every row because prefix_str is shared between
                ' rows. A cell the current row does not write, such as a null unit name, would
                ' otherwise show the previous row's text.
                prefix_str(0) = ""
                prefix_str(1) = ""
                prefix_str(2) = ""
                prefix_str(3) = ""
                prefix_str(4) = ""
                prefix_str(5) = ""
                prefix_str(6) = ""
                prefix_str(7) = ""
                prefix_str(8) = ""
                prefix_str(9) = ""
                prefix_str(10) = ""
                prefix_str(11) = ""
                prefix_str(12) = ""
                prefix_str(13) = ""
                prefix_str(14) = ""
                prefix_str(15) = ""
                prefix_str(16) = ""
                prefix_str(17) = ""
                prefix_str(18) = ""
                prefix_str(19) = ""
                prefix_str(20) = ""
                prefix_str(21) = ""
                prefix_str(22) = ""
                prefix_str(23) = ""
                prefix_str(24) = ""
                prefix_str(25) = ""
                prefix_str(26) = ""
                prefix_str(27) = ""
                prefix_str(28) = ""
                prefix_str(29) = ""
                prefix_str(30) = ""
                prefix_str(31) = ""
                prefix_str(32) = ""
                prefix_str(33) = ""
                prefix_str(34) = ""
                prefix_str(35) = ""
                prefix_str(36) = ""
                prefix_str(37) = ""

                ' J is the column index of the next cell and also the index into
                ' Throw_Total_Footer. Each cell write is followed by J = J + 1, and skipped cells
                ' still advance J, so cells and footer totals stay under their headers.
                J = 0
                ' Method 1 rows fill the ordered cells and leave the adjusted and pending cells
                ' blank. Method 2 rows leave the ordered cells blank and fill the adjusted and
                ' pending cells.
                If RS.Fields("method").Value = 1 Then
                    ' amt is the absolute value of the voucher's method 1 amount, with a null sum
                    ' treated as 0. It feeds only the price and amount cells.
                    If IsDBNull(RS.Fields("amt").Value) = True Then
                        amt = 0
                    Else
                        If RS.Fields("amt").Value < 0 Then
                            amt = RS.Fields("amt").Value * -1
                        Else
                            amt = RS.Fields("amt").Value
                        End If
                    End If
                    ' The six leading cells are built the same way in both branches. The two date
                    ' cells follow the company calendar setting, like the header.
                    prefix_str(J) = RS.Fields("refno").Value
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = CompDate_BS Then
                        prefix_str(J) = ToBS(RS.Fields("dated").Value)
                    Else
                        prefix_str(J) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = CompDate_BS Then
                        prefix_str(J) = ToBS(RS.Fields("duedate").Value)
                    Else
                        prefix_str(J) = Format(RS.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    prefix_str(J) = Trim(RS.Fields("vchno").Value)
                    J = J + 1
                    prefix_str(J) = clsmst.Vchtype2ShortName(RS.Fields("vchtype").Value)
                    J = J + 1
                    prefix_str(J) = RS.Fields("pname").Value
                    J = J + 1
                    If ReportFilters(6) = "All" Then
                        ' A null unit name leaves the empty string set above. J still advances, so
                        ' the quantity lands in its own column.
                        If IsDBNull(RS.Fields("munit").Value) = False Then
                            prefix_str(J) = RS.Fields("munit").Value
                        End If
                        J = J + 1
                        ' The ordered quantity goes into the cell and is also added to the footer
                        ' slot of the same column. A blank slot is first set to 0 so that CDbl can
                        ' read it. The new sum is stored back through Fn, so Fn's output must be
                        ' readable by CDbl when the next row adds to it. The caller's array must
                        ' reach index 21 in the widest layout.
                        prefix_str(J) = Fn(RS.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                            Throw_Total_Footer(J) = 0
                        End If
                        Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("mqty1").Value), 2)
                        J = J + 1
                        ' The adjusted and pending cells stay blank for ordered rows, but J must
                        ' still step over them.
                        prefix_str(J) = ""
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the voucher's amount divided by its ordered quantity: 5000
                            ' over 100 gives 50. A zero quantity makes the Double division yield
                            ' Infinity or NaN instead of raising an exception.
                            prefix_str(J) = Fn(amt / RS.Fields("mqty1").Value, 2)
                            J = J + 1
                        End If

                        ' The alternate and sub groups repeat the main pattern, each with its own
                        ' price. The same amt is divided by a different quantity: with amt 5000,
                        ' 100 main and 10 alternate units, the prices are 50 and 500.
                        If IsDBNull(RS.Fields("aunit").Value) = False Then
                            prefix_str(J) = RS.Fields("aunit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = Fn(RS.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                            Throw_Total_Footer(J) = 0
                        End If
                        Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("aqty1").Value), 2)
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            prefix_str(J) = Fn(amt / RS.Fields("aqty1").Value, 2)
                            J = J + 1
                        End If
                        If IsDBNull(RS.Fields("sunit").Value) = False Then
                            prefix_str(J) = RS.Fields("sunit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = Fn(RS.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                            Throw_Total_Footer(J) = 0
                        End If
                        Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("sqty1").Value), 2)
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            ' Only the sub group is followed by the Amount cell, matching the
                            ' single Amount header added after the sub group. For ordered rows
                            ' that cell holds amt itself, and amt is added to the footer.
                            prefix_str(J) = Fn(amt / RS.Fields("sqty1").Value, 2)
                            J = J + 1
                            prefix_str(J) = Fn(amt, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + amt, 2)
                            J = J + 1
                        End If
                    Else
                        ' Single-unit rows read the generic unit and qty1 fields, whichever unit
                        ' the SQL put into them. The footer indexes are 7 for the quantity and 11
                        ' for the amount when prices are shown.
                        If IsDBNull(RS.Fields("unit").Value) = False Then
                            prefix_str(J) = RS.Fields("unit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = Fn(RS.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                            Throw_Total_Footer(J) = 0
                        End If
                        Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("qty1").Value), 2)
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        If ReportFilters(7) = "Y" Then
                            prefix_str(J) = Fn(amt / RS.Fields("qty1").Value, 2)
                            J = J + 1
                            prefix_str(J) = Fn(amt, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + amt, 2)
                            J = J + 1
                        End If
                    End If
                    Dim litem As ListViewItem
                    litem = New ListViewItem(prefix_str)
                    ' The Tag holds vchcode, series and vchtype as text, each followed by a
                    ' semicolon, for the row built above.
                    litem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("series").Value & ";" & RS.Fields("vchtype").Value & ";"
                    MastList.Items.Add(litem)
                Else
                    ' Adjustment rows take amt from tlamt, the item's method 1 amount across
                    ' vouchers, as an absolute value, or 0 when it is null. Their price is
                    ' therefore based on the whole ordered amount, not on this voucher.
                    If IsDBNull(RS.Fields("tlamt").Value) = True Then
                        amt = 0
                    Else
                        If RS.Fields("tlamt").Value < 0 Then
                            amt = RS.Fields("tlamt").Value * -1
                        Else
                            amt = RS.Fields("tlamt").Value
                        End If
                    End If
                    prefix_str(J) = RS.Fields("refno").Value
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = CompDate_BS Then
                        prefix_str(J) = ToBS(RS.Fields("dated").Value)
                    Else
                        prefix_str(J) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    If AppGlobals.Comp_CompanyDateType = CompDate_BS Then
                        prefix_str(J) = ToBS(RS.Fields("duedate").Value)
                    Else
                        prefix_str(J) = Format(RS.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    prefix_str(J) = Trim(RS.Fields("vchno").Value)
                    J = J + 1
                    prefix_str(J) = clsmst.Vchtype2ShortName(RS.Fields("vchtype").Value)
                    J = J + 1
                    prefix_str(J) = RS.Fields("pname").Value
                    J = J + 1

                    ' The ordered cell is blank here. The adjusted cell comes next, and the
                    ' pending balance and price follow it.
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(RS.Fields("munit").Value) = False Then
                            prefix_str(J) = RS.Fields("munit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        ' The adjusted cell and its footer total both use the absolute value of
                        ' mqty1, so a negative sum never lowers the Adj. total.
                        If RS.Fields("mqty1").Value < 0 Then
                            prefix_str(J) = Fn(RS.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("mqty1").Value * -1), 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(RS.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("mqty1").Value), 2)
                            J = J + 1
                        End If
                        ' A null tlmqty1 counts as 0, so the balance would then start from the
                        ' adjustment alone.
                        If IsDBNull(RS.Fields("tlmqty1").Value) = True Then
                            tlmqty1 = 0
                        Else
                            tlmqty1 = RS.Fields("tlmqty1").Value
                        End If
                        ' The sign flip is written into the recordset field, so later reads of
                        ' mqty1 in this row see the flipped value. A returned 30 now reads as -30.
                        RS.Fields("mqty1").Value = RS.Fields("mqty1").Value * -1
                        ' pmqty is a first-row flag shared by every adjustment row of this build.
                        ' The first such row starts the balance from tlmqty1. Later rows add to
                        ' the carried balance and ignore their own tlmqty1. Example: tlmqty1 100,
                        ' then adjustments of -30 and -20, give balances of 70 and 50.
                        If pmqty = 0 Then
                            mqty1 = tlmqty1 + RS.Fields("mqty1").Value
                            pmqty = 1
                        Else
                            tlmqty = mqty1 + RS.Fields("mqty1").Value
                            mqty1 = tlmqty
                        End If
                        ' Only the shown value is made positive. mqty1 keeps its sign for the next
                        ' row and for the Amount cell of the sub group, which multiplies by it.
                        If mqty1 < 0 Then
                            prefix_str(J) = Fn(mqty1 * -1, 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(mqty1, 2)
                            J = J + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price divides the item's total method 1 amount by its total main
                            ' quantity: 5000 over 100 gives 50. It is the same for every
                            ' adjustment row that shares that total.
                            prefix_str(J) = Fn(amt / tlmqty1, 2)
                            J = J + 1
                        End If


                        If IsDBNull(RS.Fields("aunit").Value) = False Then
                            prefix_str(J) = RS.Fields("aunit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        ' Same rule as the main group: the adjusted cell and its footer total take
                        ' the absolute value of aqty1.
                        If RS.Fields("aqty1").Value < 0 Then
                            prefix_str(J) = Fn(RS.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("aqty1").Value * -1), 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(RS.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("aqty1").Value), 2)
                            J = J + 1
                        End If
                        ' The fetched total goes into tlaqty, which serves as the opening balance
                        ' and the price divisor. tlaqty1 then holds the scratch sum, the reverse
                        ' of the main group's names.
                        If IsDBNull(RS.Fields("tlaqty1").Value) = True Then
                            tlaqty = 0
                        Else
                            tlaqty = RS.Fields("tlaqty1").Value
                        End If
                        RS.Fields("aqty1").Value = RS.Fields("aqty1").Value * -1
                        ' Same running-balance scheme as the main group, with its own flag paqty,
                        ' so the alternate balance starts from its own total rather than from the
                        ' main one.
                        If paqty = 0 Then
                            aqty1 = tlaqty + RS.Fields("aqty1").Value
                            paqty = 1
                        Else
                            tlaqty1 = aqty1 + RS.Fields("aqty1").Value
                            aqty1 = tlaqty1
                        End If
                        ' Only the displayed figure is made positive. aqty1 keeps its sign for the
                        ' next row.
                        If aqty1 < 0 Then
                            prefix_str(J) = Fn(aqty1 * -1, 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(aqty1, 2)
                            J = J + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            prefix_str(J) = Fn(amt / tlaqty, 2)
                            J = J + 1
                        End If

                        If IsDBNull(RS.Fields("sunit").Value) = False Then
                            prefix_str(J) = RS.Fields("sunit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        ' The sub group uses the same absolute value for its adjusted cell and
                        ' footer total.
                        If RS.Fields("sqty1").Value < 0 Then
                            prefix_str(J) = Fn(RS.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("sqty1").Value * -1), 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(RS.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("sqty1").Value), 2)
                            J = J + 1
                        End If
                        If IsDBNull(RS.Fields("tlsqty1").Value) = True Then
                            tlsqty = 0
                        Else
                            tlsqty = RS.Fields("tlsqty1").Value
                        End If
                        ' As for the other groups, the flipped sub quantity is stored back in the
                        ' field before it is added to the balance.
                        RS.Fields("sqty1").Value = RS.Fields("sqty1").Value * -1
                        If psqty = 0 Then
                            sqty1 = tlsqty + RS.Fields("sqty1").Value
                            psqty = 1
                        Else
                            tlsqty1 = sqty1 + RS.Fields("sqty1").Value
                            sqty1 = tlsqty1
                        End If
                        ' As with the alternate balance, only the displayed figure is made
                        ' positive.
                        If sqty1 < 0 Then
                            prefix_str(J) = Fn(sqty1 * -1, 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(sqty1, 2)
                            J = J + 1
                        End If
                        ' The sub price divides amt by tlsqty. The Amount cell is based on the
                        ' main group: the price per main unit times the signed main balance. With
                        ' amt 5000, tlmqty1 100 and a balance of 70, it shows 3500 and adds 3500
                        ' to the footer. A negative balance gives a negative amount.
                        If ReportFilters(7) = "Y" Then
                            prefix_str(J) = Fn(amt / tlsqty, 2)
                            J = J + 1
                            prefix_str(J) = Fn((amt / tlmqty1) * mqty1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl((amt / tlmqty1) * mqty1), 2)
                            J = J + 1

                        End If
                    Else
                        If IsDBNull(RS.Fields("unit").Value) = False Then
                            prefix_str(J) = RS.Fields("unit").Value
                        End If
                        J = J + 1
                        prefix_str(J) = ""
                        J = J + 1
                        ' Single-unit adjustment rows follow the main-group pattern on qty1 and
                        ' tlqty1, with the footer slots at 8 for the adjusted quantity and 11 for
                        ' the amount.
                        If RS.Fields("qty1").Value < 0 Then
                            prefix_str(J) = Fn(RS.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("qty1").Value * -1), 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(RS.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl(RS.Fields("qty1").Value), 2)
                            J = J + 1
                        End If
                        ' tlqty holds the fetched total, used as the opening balance and the price
                        ' divisor. tlqty1 is reused below as scratch for the balance.
                        If IsDBNull(RS.Fields("tlqty1").Value) = True Then
                            tlqty = 0
                        Else
                            tlqty = RS.Fields("tlqty1").Value
                        End If
                        RS.Fields("qty1").Value = RS.Fields("qty1").Value * -1
                        ' pqty marks the first adjustment row, as pmqty does in the All layout.
                        ' Later rows add to the carried qty1.
                        If pqty = 0 Then
                            qty1 = tlqty + RS.Fields("qty1").Value
                            pqty = 1
                        Else
                            tlqty1 = qty1 + RS.Fields("qty1").Value
                            qty1 = tlqty1
                        End If
                        ' Only the displayed figure is made positive. qty1 keeps its sign for the
                        ' next row and the amount column.
                        If qty1 < 0 Then
                            prefix_str(J) = Fn(qty1 * -1, 2)
                            J = J + 1
                        Else
                            prefix_str(J) = Fn(qty1, 2)
                            J = J + 1
                        End If
                        ' Amount is the price times the signed running balance: 5000 over 100 is
                        ' 50, and times a balance of 70 is 3500. That figure is added to the
                        ' footer slot of the Amount column.
                        If ReportFilters(7) = "Y" Then
                            prefix_str(J) = Fn(amt / tlqty, 2)
                            J = J + 1
                            prefix_str(J) = Fn((amt / tlqty) * qty1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then
                                Throw_Total_Footer(J) = 0
                            End If
                            Throw_Total_Footer(J) = Fn(CDbl(Throw_Total_Footer(J)) + CDbl((amt / tlqty) * qty1), 2)
                            J = J + 1

                        End If

                    End If
                    Dim litem As ListViewItem
                    litem = New ListViewItem(prefix_str)
                    litem.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("series").Value & ";" & RS.Fields("vchtype").Value & ";"
                    MastList.Items.Add(litem)
                End If
                RS.MoveNext()
            Loop
        End If
        ' These settings, together with the flag and progress-bar changes below, run after either
        ' branch. A call that skips the rebuild still leaves the list in details view with grid
        ' lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Setting reportAbort True here means the loop above stops on its first row until
        ' something else sets the flag back to False. DoEvents lets the hidden progress bar and
        ' the new rows repaint before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
