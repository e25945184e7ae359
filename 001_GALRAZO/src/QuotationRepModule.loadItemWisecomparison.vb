' Builds an item-wise purchase quotation comparison in a ListView, with one row per quoting party
' for each item that has quotations in the date range, showing that party's lowest-priced
' quotation line. Control runs through three nested recordsets: item codes from vchitemref, then
' the party codes for each item, then a top-1 query for each item/party pair whose subqueries work
' out quantity and unit price. ReportFilters carries the filter kind at index 0, the group name at
' 1, the item or category name at 2, and the from and to dates at 3 and 4. Aborting and the
' end-of-report state go through AppGlobals.reportAbort and AppGlobals.tmpentercnt, which are
' shared with the calling form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class QuotationRepModule
    ''' <summary>
    ''' ReportReload is written back to the caller. The first call sets it True, so a later call
    ''' made while RefreshReport is checked returns at once without rebuilding the list.
    ''' Throw_Total_Footer is replaced by the totals taken from the finished list.
    ''' </summary>
    Public Sub loadItemWisecomparison(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tcnt As Long
        Dim vt As Long
        ' The early exit leaves the same global state as a normal finish, so the caller sees the
        ' report as completed and the progress bar hidden.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        Dim bal() As String
        Dim itm As Windows.Forms.ListViewItem
        Dim j As Integer
        LableHading.Text = "Purchase Quotation Comparison(Item-Wise)"
        ' This voucher type filter is used by every query below, with rectype 16 repeated next to
        ' it in each one.
        vt = 27
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        clearData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        clearData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        'Apply Appropiate Header Columns
        MastList.Columns.Add("Item Name", 330, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Best Price", 100, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. No.", 100, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Left)

        IniMastList(MastList)

        ' The header label and the SQL filter below branch on the same ReportFilters(0) value. Any
        ' kind other than GROUP, ONE, CATEGORY or SELECTED shows "All Items" and adds no item
        ' condition to the query.
        If ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)

        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Items"
        Else
            Lbl_Header2.Text = "All Items"
        End If
        ' For AD-type companies, dates go through getDateForReportHeading. Otherwise they are
        ' shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = DateType_AD Then
            Lbl_Header5.Text = "From : " & getDateForReportHeading(CDate(ReportFilters(3))) & " To : " & getDateForReportHeading(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        'Header Information of the Report Ended
        ReDim bal(40)
        ' BeginUpdate is matched by EndUpdate on each abort exit and at the normal end.
        MastList.BeginUpdate()

        ' Holds the item code of the last row written, so the item name is printed only on the
        ' first row of each item's group.
        Dim cnt As Object
        ' lastItem and lastParty start at -1, so the first party row normally differs from them
        ' and is processed.
        Dim lastItem As Long = -1

        Dim lastParty As Long = -1
        Dim a As String
        ' In the outer query, the GROUP BY added at the end makes each item code with matching
        ' voucher lines in the range appear once.
        a = "select itemcode from vchitemref where vchtype=" & vt & " and rectype = " & 16 & " "
        a = a & " and dated>=" & getDateForDB(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & getDateForDB(CDate(ReportFilters(4)), 0, False)

        If ReportFilters(0) = "ALL" Then
            a = a & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The IN list is BuildMasterFilter's output followed directly by -1.
            a = a & " and  itemcode in (select code from master1 where parentgrp in (" & BuildMasterFilter(CStr(ReportFilters(1))) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            ' Item lookup by name uses master type 6, the same type the unit subquery below
            ' requires of items.
            a = a & " and itemcode = " & ThisDrCr.MasterName2Code(CStr(ReportFilters(2)), 6, 0)
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' SelectedMaster(1) is inserted as the IN list exactly as given, so it must already be
            ' a comma-separated list of item codes.
            a = a & " and itemcode in ( " & SelectedMaster(1) & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            a = a & " and itemcode in(select mastercode from mastercategory where catecode in (" & ThisDrCr.MasterName2Code(CStr(ReportFilters(2)), 121, 0) & "))"
        End If

        a = a & " group by itemcode order by itemcode"
        Dim rs As New ADODB.Recordset
        rs = ThisExecuteQuery.RunSqlQueryReturn(a, 1)
        tcnt = 1
        Do While Not rs.EOF
            ' Aborting still calls EndUpdate, so the ListView resumes drawing with the rows added
            ' so far.
            If AppGlobals.reportAbort Then MastList.EndUpdate() : Exit Sub
            ' This is the percentage of items processed. ProgressBar.Value is an Integer, so the
            ' Double quotient is rounded on assignment.
            PrgressBar.Value = (tcnt / rs.RecordCount) * 100
            tcnt = tcnt + 1

            Dim sqlStr As String
            ' Party codes are not made distinct here. A party with several quotation lines for the
            ' item appears on consecutive rows because of ORDER BY partycode.
            sqlStr = "select partycode from vchitemref where itemcode=" & rs.Fields("itemcode").Value & " and vchtype=" & vt & " and rectype = " & 16 & " and  dated>=" & getDateForDB(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & getDateForDB(CDate(ReportFilters(4)), 0, False) & " order by partycode"
            Dim rs2 As New ADODB.Recordset

            rs2 = ThisExecuteQuery.RunSqlQueryReturn(sqlStr, 1)
            Do While Not rs2.EOF

                ' Because And binds tighter than Or, the three clauses together mean "not (same
                ' party and same item)". So only the first of a run of identical party codes for
                ' one item is processed. Example: if the previous item was 7 and item 10 has party
                ' rows 5, 5, 8, the rows are processed, skipped, processed. A party that ended
                ' item 7 still counts as new when it first appears for item 10.
                If lastParty <> rs2.Fields("partycode").Value And lastItem <> rs.Fields("itemcode").Value Or lastParty <> rs2.Fields("partycode").Value And lastItem = rs.Fields("itemcode").Value Or lastParty = rs2.Fields("partycode").Value And lastItem <> rs.Fields("itemcode").Value Then
                    Dim str_Main As String = ""
                    ' The inner query groups the pair's voucher lines and computes per-reference
                    ' figures in correlated subqueries. TOP 1 then keeps only the cheapest line,
                    ' so each pair yields at most one row.
                    str_Main = "select top 1 * from(" & "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"

                    'including Party Name without Code
                    str_Main = str_Main & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                    'The following two Lines are most important and they are helpful to get the Qty [ first type quantity wise ]
                    'Mainqty=actual Qty
                    str_Main = str_Main & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vt & ") " & " and ip.rectype = " & 16 & " " & " and ip.itemcode=" & rs.Fields("itemcode").Value & " " & " and ip.partycode=" & rs2.Fields("partycode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode " & " and ip.method=1) as qty1,"
                    ' pqty1, the quantity shown in the report, sums Mainqty over every method for
                    ' the same refcode. By contrast, qty1 above and price and amt below count only
                    ' method=1 lines.
                    str_Main = str_Main & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vt & ") " & " and ip.rectype = " & 16 & " " & " and ip.itemcode=" & rs.Fields("itemcode").Value & " and ip.partycode=" & rs2.Fields("partycode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode) as pqty1,"
                    str_Main = str_Main & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                    ' Unit price is total amount divided by total quantity for the reference. For
                    ' example, amounts 300 and 200 on quantities 1 and 3 give 500 / 4 = 125.
                    str_Main = str_Main & " (select (sum(amount)/sum(Mainqty)) from vchitemref as ip where ip.vchtype in(" & vt & ") " & " and ip.rectype = " & 16 & " " & " and ip.itemcode=" & rs.Fields("itemcode").Value & " and ip.partycode=" & rs2.Fields("partycode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode and ip.method=1) as price,"

                    'The Following is the third type amount[Net] wise
                    str_Main = str_Main & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vt & ") " & " and ip.rectype = " & 16 & " " & " and ip.itemcode=" & rs.Fields("itemcode").Value & " and ip.partycode=" & rs2.Fields("partycode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode and ip.method=1) as amt "
                    str_Main = str_Main & "  from vchitemref where itemcode=" & rs.Fields("itemcode").Value & " and partycode=" & rs2.Fields("partycode").Value & " and rectype = " & 16 & "  and vchtype in(" & vt & ")"

                    str_Main = str_Main & "  and dated>=" & getDateForDB(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & getDateForDB(CDate(ReportFilters(4)), 0, False)
                    ' The ORDER BY applies to the derived table v, which is what makes TOP 1 pick
                    ' the lowest price.
                    str_Main = str_Main & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype   ) as v order by itemcode,price asc"
                    Dim rs_Main As New ADODB.Recordset
                    rs_Main = ThisExecuteQuery.RunSqlQueryReturn(str_Main, 1)

                    tcnt = 1

                    Do While Not rs_Main.EOF
                        If AppGlobals.reportAbort Then MastList.EndUpdate() : Exit Sub
                        PrgressBar.Value = (tcnt / rs_Main.RecordCount) * 100
                        tcnt = tcnt + 1
                        ' Slots 0 to 20 of the 41-slot buffer are blanked for every row so nothing
                        ' carries over from the previous row. Only slots 0 to 5 are filled, one
                        ' for each column added above.
                        bal(0) = ""
                        bal(1) = ""
                        bal(2) = ""
                        bal(3) = ""
                        bal(4) = ""
                        bal(5) = ""
                        bal(6) = ""
                        bal(7) = ""
                        bal(8) = ""
                        bal(9) = ""
                        bal(10) = ""
                        bal(11) = ""
                        bal(12) = ""
                        bal(13) = ""
                        bal(14) = ""
                        bal(15) = ""
                        bal(16) = ""
                        bal(17) = ""
                        bal(18) = ""
                        bal(19) = ""
                        bal(20) = ""
                        j = 0
                        ' Both branches fill the same six slots and differ only in slot 0. That
                        ' slot gets the item name on an item's first row and stays blank for later
                        ' parties of the same item.
                        If cnt <> rs_Main.Fields("itemcode").Value Then
                            bal(j) = rs_Main.Fields("iname").Value
                            j = j + 1
                            bal(j) = rs_Main.Fields("pname").Value

                            j = j + 1
                            bal(j) = FormatAmount(CDbl(rs_Main.Fields("pqty1").Value), ThisCompany.CurrencyDecimalPlace)
                            j = j + 1
                            bal(j) = FormatAmount(CDbl(rs_Main.Fields("price").Value), ThisCompany.CurrencyDecimalPlace)

                            j = j + 1
                            bal(j) = Trim(rs_Main.Fields("vchno").Value)
                            j = j + 1
                            If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                                bal(j) = getDateForReportHeading(CDate(rs_Main.Fields("dated").Value))
                            Else
                                bal(j) = VB.Format((rs_Main.Fields("dated").Value), "dd-MM-yyyy")
                            End If
                            j = j + 1

                        Else
                            bal(j) = ""

                            j = j + 1
                            bal(j) = rs_Main.Fields("pname").Value

                            j = j + 1
                            bal(j) = FormatAmount(CDbl(rs_Main.Fields("pqty1").Value), ThisCompany.CurrencyDecimalPlace)
                            j = j + 1
                            bal(j) = FormatAmount(CDbl(rs_Main.Fields("price").Value), ThisCompany.CurrencyDecimalPlace)

                            j = j + 1
                            bal(j) = Trim(rs_Main.Fields("vchno").Value)
                            j = j + 1
                            If AppGlobals.Comp_CompanyDateType = DateType_AD Then
                                bal(j) = getDateForReportHeading(CDate(rs_Main.Fields("dated").Value))
                            Else
                                bal(j) = VB.Format((rs_Main.Fields("dated").Value), "dd-MM-yyyy")
                            End If
                            j = j + 1

                        End If
                        ' This is updated after the row is built, so the next row compares against
                        ' this one.
                        cnt = rs_Main.Fields("itemcode").Value
                        CreatMastListitem(MastList, bal, rs_Main.Fields("Vchcode").Value, 1, 1, 1, rs_Main.Fields("itemCode").Value)
                        itm = New Windows.Forms.ListViewItem(bal)
                        ' The tag packs voucher code, series and voucher type separated by
                        ' semicolons, with a trailing semicolon.
                        itm.Tag = rs_Main.Fields("vchcode").Value & ";" & rs_Main.Fields("series").Value & ";" & rs_Main.Fields("vchtype").Value & ";"
                        MastList.Items.Add(itm)

                        rs_Main.MoveNext()
                    Loop
                    rs_Main.Close()
                End If
                ' These are recorded for every party row, whether it was skipped or not, so the
                ' next row's repeat test sees the codes immediately before it.
                lastParty = rs2.Fields("partycode").Value
                lastItem = rs.Fields("itemcode").Value
                rs2.MoveNext()
            Loop
            rs2.Close()
            rs.MoveNext()
        Loop
        rs.Close()
        ' Totals are taken from the finished list and returned through the ByRef footer array.
        Throw_Total_Footer = getDetailListReportTotal(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True on both exits, and the loops stop whenever it is True. The
        ' caller must therefore reset it to False before each run for any rows to load.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
