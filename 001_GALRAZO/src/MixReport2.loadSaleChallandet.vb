' Fills a details ListView with a pending sale challan report and keeps per-column footer totals.
' A single union SQL query over vchitemref and master1 returns one group of rows per challan line
' (method=1) and one per adjustment line (method=2). Each row is split into the "Challan Qty." or
' "Adj. Qty." column by the sign of qty1, and priced from amt. The layout depends on two
' ReportFilters flags: index 1 adds a Material Centre column and index 8 adds Price and Amount
' columns. The row-filling code walks a running column index that must match the column order
' added at the top.
Imports ADODB
Imports System.Math

Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Management

Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 account name, 1 material-centre flag, 2 material
    ''' centre, 3 series, 4 and 5 from/to dates, 6 a master1 column used as the item's display name,
    ''' 7 item name, 8 price flag, 9 refcode. Throw_Total_Footer is indexed by the same column
    ''' positions as the list.
    ''' </summary>
    Public Sub loadSaleChallandet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Whenever AppGlobals.Comp_CompanyDateType equals this value, dates are shown through
        ' ConvGregorianToTamil instead of dd-MM-yyyy.
        Const CompanyDateType_DE As String = CompanyDateTypeAD
        ' 1-based row counter used only for the progress bar.
        Dim recordno As Integer

        Dim itt As ListViewItem
        ''*************For Refresh
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Pending Sale Challan Report - Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called here and again after the SQL is built. The header label texts are assigned
            ' after the second call.
            add_column_header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' The column order added here fixes the indexes used later. With the material centre
            ' column the order is Date 0, Vch No 1, VchType 2, Party 3, Item 4, Material Centre 5,
            ' Challan 6, Adj 7, Unit 8, Price 9, Amount 10. Without it, every index from Challan
            ' onward moves down by one.
            If ReportFilters(1) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

            ' Price and Amount always come last, so the row loop can fill them after Unit.
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' A VB array bound gives Columns.Count + 1 elements, so the array always holds every
            ' column. The loop clears the first Count entries for each row.
            Dim PARAMETER(MastList.Columns.Count) As String 'Collect parameters here

            Dim index As Object, i As Integer = 0
            Dim SSQL As String
            Dim NewRs As ADODB.Recordset

            ' Spliced into the SQL as the rectype list, while outrec is spliced as the vchtype
            ' list of the correlated subqueries.
            Const inrec As Integer = 8 'challan
            Const outrec As String = "11"    'adj.

            ' Both branches build the same two-part union. The material-centre branch also selects
            ' and groups by mccode, returns mcname, and limits every correlated sum to the chosen
            ' material centre.
            If ReportFilters(1) = "Y" Then
                ' ReportFilters(6) is inserted directly as a master1 column name to fetch the
                ' item's display name. Party, item and material-centre names come from master1
                ' lookups on the row's codes.
                SSQL = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' First half (challan lines): opqty is the literal 0. qty1 sums Mainqty of all
                ' method=1 lines with the same item and refcode, restricted to the filter party,
                ' material centre and item. The second argument of MasterName2Code matches the
                ' mastertype used in this query for items (6) and material centres (11).
                SSQL += " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as qty1,"
                SSQL += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SSQL += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ") as amt "
                ' The outer query keeps only method=1 lines of the selected refcode
                ' (ReportFilters(9)).
                SSQL += "  from vchitemref where method=1 and rectype in(" & inrec & ") and refcode=" & ReportFilters(9) & ""
                ' Both date bounds are inclusive. Choosing "--All Series--" drops the series
                ' restriction; any other name limits rows to vouchers whose tran1.seriescode
                ' matches that series.
                SSQL += "  and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "" & If(ReportFilters(3) = "--All Series--", "", " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  ")
                ' Grouping collapses repeated lines of the same item in the same voucher into one
                ' report row. The correlated subqueries are evaluated once for each group.
                SSQL += " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,partycode) as v "
                SSQL += " union all "
                ' Second half (adjustment lines) selects the same columns in the same order, which
                ' union all requires.
                SSQL += " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' opqty here carries the challan total that the first half reports as qty1. qty1
                ' is this voucher's own method=2 Mainqty sum, restricted by vchcode. That gives
                ' the amt/opqty price used later for negative rows.
                SSQL += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchcode=vchitemref.vchcode) as qty1,"
                SSQL += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SSQL += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ") as amt "
                ' The outer query keeps only method=2 lines, with the same refcode, date and
                ' series filters as the first half.
                SSQL += "  from vchitemref where method=2 and rectype in(" & inrec & ") and refcode=" & ReportFilters(9) & ""
                SSQL += "  and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "" & If(ReportFilters(3) = "--All Series--", "", " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  ")
                SSQL += " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,partycode) as v "
            Else
                ' Same union without mccode, mcname or any material-centre condition. The row loop
                ' therefore never reads mcname in this case.
                SSQL = "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                SSQL += " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as qty1,"
                SSQL += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SSQL += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ") as amt "
                SSQL += "  from vchitemref where method=1 and rectype in(" & inrec & ") and refcode=" & ReportFilters(9) & ""
                SSQL += "  and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "" & If(ReportFilters(3) = "--All Series--", "", " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  ")
                SSQL += " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,partycode) as v "

                SSQL += " union all "

                SSQL += " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                SSQL += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.vchcode=vchitemref.vchcode) as qty1,"
                SSQL += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                SSQL += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(" & outrec & ") and ip.rectype in(" & inrec & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " ) as amt "
                SSQL += "  from vchitemref where method=2 and rectype in(" & inrec & ") and refcode=" & ReportFilters(9) & ""
                SSQL += "  and dated>=" & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(5)), 0, False) & "" & If(ReportFilters(3) = "--All Series--", "", " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  ")
                SSQL += " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,partycode) as v "
            End If


            ' The header labels echo the filters as entered, using names rather than codes.
            add_column_header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters(7)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            ' The From/To line follows the same company date-type choice as the Date column.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_DE Then
                Lbl_Header5.Text = "From : " & ConvGregorianToTamil(CDate(ReportFilters(4))) & " To : " & ConvGregorianToTamil(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If


            NewRs = New ADODB.Recordset
            ' The recordset returned by QueryExecutor replaces the one just created.
            NewRs = QueryExecutor.RunSqlQueryReturn(SSQL, 1)

            ' Progress is recordno / RecordCount * 100. With 4 rows the bar shows 25, 50, 75, 100.
            recordno = 1
            While NewRs.EOF = False
                ' AppGlobals.reportAbort is set True at the end of every call. A caller must clear
                ' it before the next load, or the loop stops at the first row with an empty list.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = CInt((recordno / NewRs.RecordCount) * 100)
                recordno = recordno + 1

                ' Clearing every slot matters because price and amount are left untouched when
                ' qty1 is null.
                For index = 0 To MastList.Columns.Count - 1
                    PARAMETER(index) = ""
                Next

                ' Column 0 is the voucher date, shown in the same date style as the header.
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_DE Then
                    PARAMETER(0) = ConvGregorianToTamil(NewRs.Fields("dated").Value)
                Else
                    PARAMETER(0) = Format(NewRs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                PARAMETER(1) = Trim(NewRs.Fields("vchno").Value)
                PARAMETER(2) = MasterData.Vchtype2ShortName(NewRs.Fields("vchtype").Value)


                PARAMETER(3) = NewRs.Fields("pname").Value
                ' From here on, i is the running column index, so the Material Centre column
                ' shifts every later slot by one.
                i = 4
                PARAMETER(i) = NewRs.Fields("Iname").Value
                i = i + 1
                ' A null mcname becomes an empty cell. Either way the index moves past the
                ' Material Centre column.
                If ReportFilters(1) = "Y" Then
                    If IsDBNull(NewRs.Fields("mcname").Value) Then
                        PARAMETER(i) = ""
                        i = i + 1
                    Else
                        PARAMETER(i) = NewRs.Fields("mcname").Value
                        i = i + 1
                    End If
                End If
                ' A null qty1 leaves both quantity cells empty. Otherwise exactly one of the
                ' Challan and Adj cells gets a value, chosen by sign.
                If IsDBNull(NewRs.Fields("qty1").Value) = False Then
                    ' Zero and positive values go to Challan Qty. A blank footer slot is seeded
                    ' with 0 before the running total is added.
                    If NewRs.Fields("qty1").Value >= 0 Then
                        PARAMETER(i) = FormatDecimal(NewRs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(NewRs.Fields("qty1").Value), 2)
                        i = i + 1
                    Else
                        PARAMETER(i) = ""
                        i = i + 1
                    End If
                    ' Negative values go to Adj. Qty. as a positive number. For example, qty1 = -4
                    ' shows 4.00 and adds 4 to that column's footer total.
                    If NewRs.Fields("qty1").Value < 0 Then
                        PARAMETER(i) = FormatDecimal((NewRs.Fields("qty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal((Throw_Total_Footer(i) + CDbl(NewRs.Fields("qty1").Value * -1)), 2)
                        i = i + 1
                    Else
                        PARAMETER(i) = ""
                        i = i + 1
                    End If

                Else
                    ' Both quantity slots are skipped so that Unit still lands in its own column.
                    PARAMETER(i) = ""
                    i = i + 1
                    PARAMETER(i) = ""
                    i = i + 1
                End If

                ' Unit is the master1 name found through the item's v1 code.
                PARAMETER(i) = If(IsDBNull(NewRs.Fields("unit").Value), "", NewRs.Fields("unit").Value)
                i = i + 1
                ' Price and Amount are filled only when the price flag is set and qty1 is present.
                ' Otherwise their cells stay empty from the reset above.
                If ReportFilters(8) = "Y" AndAlso IsDBNull(NewRs.Fields("qty1").Value) = False Then
                    ' Adjustment rows price by challan total: price = amt / opqty and amount =
                    ' price * -qty1. With amt 500, opqty 10 and qty1 -4, that gives price 50.00
                    ' and amount 200.00.
                    If NewRs.Fields("qty1").Value < 0 Then
                        PARAMETER(i) = FormatDecimal(NewRs.Fields("amt").Value / NewRs.Fields("opqty").Value, 2)
                        i = i + 1
                        PARAMETER(i) = FormatDecimal((NewRs.Fields("amt").Value / NewRs.Fields("opqty").Value) * (NewRs.Fields("qty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl((NewRs.Fields("amt").Value / NewRs.Fields("opqty").Value) * (NewRs.Fields("qty1").Value * -1)), 2)
                        i = i + 1
                    Else

                        ' For rows where qty1 is zero or positive, price = amt / qty1 and the full
                        ' amt is the amount. With amt 500 and qty1 10, that gives price 50.00 and
                        ' amount 500.00. Only the amount is totalled in the footer.
                        PARAMETER(i) = FormatDecimal(NewRs.Fields("amt").Value / NewRs.Fields("qty1").Value, 2)
                        i = i + 1
                        PARAMETER(i) = FormatDecimal(NewRs.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(NewRs.Fields("amt").Value), 2)
                        i = i + 1
                    End If
                End If
                ' The row has as many entries as PARAMETER, including the one extra slot from the
                ' array bound.
                itt = New ListViewItem(PARAMETER) 'Where PARAMETER is an array of strings [String()]
                ' The tag packs voucher code, series code and voucher type, each followed by ";".
                itt.Tag = NewRs.Fields("Vchcode").Value & ";" & NewRs.Fields("series").Value & ";" & NewRs.Fields("vchtype").Value & ";"

                MastList.Items.Add(itt)
                NewRs.MoveNext()
            End While
            ' The recordset is closed even when the loop ended early through reportAbort.
            NewRs.Close()
        End If

        ' Both paths end here: the flags are set True, the progress bar is hidden, and DoEvents
        ' lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
