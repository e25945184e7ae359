' Builds a ListView report of returnable material for one party, one item and one reference code
' within a date range. The single method clears the list and sets its columns, fills the header
' labels from the filter list, then runs one union query. The first half of the query returns
' original (method 1) rows and the second half returns adjustment (method 2) rows. Each result row
' becomes a list item whose voucher columns print only when the voucher or reference changes, and
' running totals go into the footer array shared with the caller by reference. Every call ends by
' raising AppGlobals.reportAbort and hiding the progress bar.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 "ALL" or not, 4 the name
    ''' resolved with master type 11, 5 and 6 the from and to dates, 7 "Y" to show price columns,
    ''' and 8 the reference code.
    ''' </summary>
    Public Sub loadReturnableMaterialRcvdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When RefreshReport is checked and a report has already been loaded, the call only raises
        ' the abort and count flags and hides the progress bar, leaving the current list
        ' untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with RefreshReport ticked takes the stop
            ' path above instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Returnable Material Receive details "

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Reset_Report receives the header and footer labels and the totals array, which the
            ' loop below fills by column index.
            Call Reset_Report(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Reset_Report(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order fixes the md index used in the loop: 0 date, 1 due date, 2 voucher
            ' number, 3 type, 4 item, 5 unit, 6 ordered quantity, 7 adjusted quantity, and when
            ' shown 8 price and 9 amount.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            ' The same flag is checked again for each row, so price and amount values are produced
            ' only when these two columns exist.
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            '---------------------------- Main Program
            Dim md(40) As String
            Dim xx As ListViewItem
            Dim j As Integer
            ' vchcode and refcode remember the previous row, so consecutive rows of one voucher
            ' and reference show their voucher columns once. Starting both at -1 makes the first
            ' row print them unless both of its codes are -1.
            Dim vchcode As Long = -1
            Dim vchtype As Long = -1
            Dim refcode As Long = -1
            Lbl_Header2.Text = "Party Name : " & ReportFilters.Item(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)

            ' Dates in the headers and cells follow the company's date type: AltDateString when it
            ' equals AltDateType, otherwise dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header5.Text = "From : " & AltDateString(ReportFilters.Item(5)) & " To : " & AltDateString(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If

            ' Val followed by CLng turns the filter into a whole number before it goes into the
            ' SQL text, so "12abc" becomes "12" and a non-numeric value becomes "0".
            Dim refCodeFilter As String = CStr(CLng(Val(ReportFilters.Item(8))))
            ' The first union half lists method 1 rows of voucher type 4. Its column names (dated,
            ' vchno, vchcode, series, qty1, opqty, unit, amt and so on) are the names the loop
            ' reads, and the second half's columns map onto them by position.
            Dim q1 As String = "select * from(select dated,itemsrno,srno,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Dim rs As ADODB.Recordset

            ' With "ALL" the sums cover every mccode. Otherwise each subquery and the outer filter
            ' also require mccode to equal the code of filter 4, looked up as master type 11.
            If ReportFilters.Item(2) = "ALL" Then
                ' qty1 and amt here are subqueries that depend only on the filter values, not on
                ' the current row. Every method 1 row therefore carries the same total quantity
                ' and amount for the party, item and reference, and opqty is fixed at 0 for this
                ' half.
                q1 += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & refCodeFilter & " and ip.method=1) as qty1, 0 as opqty,"
                ' The unit name is found through the item master's v1 field, which holds the code
                ' of another master row.
                q1 += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                q1 += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & refCodeFilter & " and ip.method=1) as amt"
            Else
                q1 += " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & refCodeFilter & " and ip.method=1) as qty1, 0 as opqty,"
                q1 += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                q1 += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & refCodeFilter & " and ip.method=1) as amt"
            End If

            ' The outer filters restrict rows to the chosen item and party, looked up by name with
            ' master types 6 and 2, and to the reference code.
            q1 += "  from vchitemref where vchtype in(4) and method=1 and refcode=" & refCodeFilter & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " "
            ' Both date bounds are inclusive.
            q1 += "  and dated>=" & DateToSql(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters.Item(6)), 0, False) & ""
            If ReportFilters.Item(2) = "ALL" Then
            Else
                q1 += " and mccode =" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & " "
            End If
            ' Grouping merges rows that share all the listed keys before the union.
            q1 += " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,partycode) as v "
            q1 += " union all "

            ' The second half lists method 2 rows for the same reference. Date, voucher number,
            ' code, type and series are taken from a method 2 row of the same reference and item
            ' and placed where dated, vchno, vchcode, vchtype and series sit in the first half.
            q1 += "select * from(select (select dated from vchitemref as v where v.refcode=" & refCodeFilter & "  and v.method=2 and v.refcode=" & refCodeFilter & " and v.itemcode=vchitemref.itemcode) as adjdated,itemsrno,srno,(select vchno from vchitemref as v where v.refcode=" & refCodeFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchno,(select vchcode from vchitemref as v where v.refcode=" & refCodeFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchcode,(select vchtype from vchitemref as v where v.refcode=" & refCodeFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchtype,refcode,refno,duedate,itemcode,bincode,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where  t.vchtype in(select vchtype from vchitemref as v where v.refcode=" & refCodeFilter & "  and v.method=2 and v.refcode=" & refCodeFilter & " and v.itemcode=vchitemref.itemcode) and t.vchcode in(select vchcode from vchitemref as v where v.refcode=" & refCodeFilter & "  and v.method=2 and v.refcode=" & refCodeFilter & " and v.itemcode=vchitemref.itemcode)) as adjseries,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters.Item(2) = "ALL" Then
                ' In this half recqty1 is the method 2 quantity sum and lands in qty1. opqty is
                ' the method 1 quantity sum, which the price calculation divides by when qty1 is
                ' negative.
                q1 += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & refCodeFilter & ")as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & refCodeFilter & ")as opqty,"
                q1 += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                ' amt is the same method 1 amount sum as in the first half, so rows from both
                ' halves are priced against the method 1 value.
                q1 += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & refCodeFilter & " and ip.method=1) as amt"
            Else
                q1 += " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & refCodeFilter & ")as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & refCodeFilter & ")as opqty,"
                q1 += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                q1 += ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype = 23 and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & refCodeFilter & " and ip.method=1) as amt"
            End If
            q1 += "  from vchitemref where method=2 and refcode=" & refCodeFilter & " and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            q1 += "  and dated>=" & DateToSql(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters.Item(6)), 0, False) & ""

            If ReportFilters.Item(2) = "ALL" Then
            Else
                q1 += " and mccode =" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & " "
            End If
            ' Ordering by date, then voucher code and serials, keeps the rows of one voucher
            ' adjacent, which the repeat suppression in the loop relies on.
            q1 += " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,partycode) as v order by dated,vchcode,itemsrno,srno,refcode"


            rs = New ADODB.Recordset
            ' RunSqlQueryReturn is called with 1, and its recordset replaces the one created on
            ' the line above.
            rs = QueryExecutor.RunSqlQueryReturn(q1, 1)
            ' Progress is the counter divided by RecordCount, times 100. With 4 records the bar
            ' shows 25, 50, 75 and 100.
            ProgressCounter = 1
            Do While Not rs.EOF
                ' The abort flag is checked before each row, so raising it stops filling after the
                ' current row and the rows already added remain.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = CInt((CDbl(ProgressCounter) / CDbl(rs.RecordCount)) * 100)
                ProgressCounter = ProgressCounter + 1

                ' Clearing the cells keeps values from the previous row out of the columns this
                ' row leaves unset, such as quantity and price when qty1 is null.
                md(0) = ""
                md(1) = ""
                md(2) = ""
                md(3) = ""

                md(4) = ""
                md(5) = ""
                md(6) = ""
                md(7) = ""
                md(8) = ""
                md(9) = ""
                md(10) = ""
                md(11) = ""
                md(12) = ""
                md(13) = ""
                md(14) = ""
                md(15) = ""
                j = 0

                ' A new voucher or reference prints date, due date, number and type. A repeat
                ' prints four blanks, so j still reaches index 4 for the item name.
                If vchcode <> rs.Fields("vchcode").Value Or refcode <> rs.Fields("refcode").Value Then

                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        md(j) = AltDateString(rs.Fields("dated").Value)
                    Else
                        md(j) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    j = j + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        md(j) = AltDateString(rs.Fields("duedate").Value)
                    Else
                        md(j) = Format(rs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If

                    j = j + 1
                    ' Rows with a negative voucher code show the reference number instead of the
                    ' voucher number.
                    If rs.Fields("vchcode").Value < 0 Then
                        md(j) = Trim(rs.Fields("refno").Value)
                        j = j + 1
                    Else
                        md(j) = Trim(rs.Fields("vchno").Value)
                        j = j + 1
                    End If
                    ' Vchtype2ShortName supplies the Type column text from the voucher type code.
                    md(j) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    j = j + 1
                Else
                    md(j) = ""
                    j = j + 1
                    md(j) = ""
                    j = j + 1
                    md(j) = ""
                    j = j + 1
                    md(j) = ""
                    j = j + 1
                End If
                ' These are stored after the comparison, so the next row is compared against this
                ' one.
                vchcode = rs.Fields("vchcode").Value
                refcode = rs.Fields("refcode").Value
                md(j) = rs.Fields("Iname").Value
                j = j + 1
                ' When qty1 is null, the unit, quantity, price and amount cells all stay blank and
                ' no totals change.
                If Not IsDBNull(rs.Fields("qty1").Value) Then
                    md(j) = rs.Fields("unit").Value

                    j = j + 1
                    ' A positive qty1 goes in the ordered column (index 6), and a negative one,
                    ' sign removed, goes in the adjusted column (index 7). Zero leaves both blank,
                    ' and each column's total is kept in Throw_Total_Footer at the same index.
                    If rs.Fields("qty1").Value > 0 Then
                        md(j) = (FormatDecimals(rs.Fields("qty1").Value, 2))
                        ' Totals are held as text. A blank slot is seeded with 0 before adding, so
                        ' a blank slot plus 10 becomes the FormatDecimals text of 10.
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value), 2)
                        j = j + 1
                    Else
                        md(j) = ""
                        j = j + 1
                    End If
                    If rs.Fields("qty1").Value < 0 Then
                        md(j) = FormatDecimals(rs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("qty1").Value * -1), 2)
                        j = j + 1
                    Else
                        md(j) = ""
                        j = j + 1
                    End If
                    ' Price and amount always sit at indexes 8 and 9, because j is 8 at this
                    ' point.
                    If ReportFilters.Item(7) = "Y" Then
                        ' For a negative qty1 the price is amt/opqty and the amount is that price
                        ' times the quantity without its sign. For example, amt 500, opqty 10 and
                        ' qty1 -4 give a price of 50 and an amount of 200.
                        If rs.Fields("qty1").Value < 0 Then
                            md(j) = FormatDecimals(rs.Fields("amt").Value / rs.Fields("opqty").Value, 2)
                            j = j + 1
                            md(j) = FormatDecimals(rs.Fields("amt").Value / rs.Fields("opqty").Value * (rs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value / rs.Fields("opqty").Value * (rs.Fields("qty1").Value * -1)), 2)
                            j = j + 1
                        Else
                            ' Otherwise the price is amt/qty1 and the amount is amt itself, so amt
                            ' 500 and qty1 10 give a price of 50 and an amount of 500. Only the
                            ' amount column is totalled.
                            md(j) = FormatDecimals(rs.Fields("amt").Value / rs.Fields("qty1").Value, 2)
                            j = j + 1
                            md(j) = FormatDecimals((rs.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("amt").Value), 2)
                            j = j + 1
                        End If
                    End If
                End If
                ' The item is built from the whole md array, one string per column in order.
                xx = New ListViewItem(md)
                ' The tag packs voucher code, series and voucher type separated by semicolons with
                ' a trailing one, e.g. "15;3;4;". For method 2 rows these are the adjustment
                ' voucher's values.
                xx.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"

                MastList.Items.Add(xx)

                rs.MoveNext()

            Loop
            '----------------------------End Main Program
        End If

        ' These display settings are applied on both paths, including the stop path.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Raising the abort flag and hiding the bar here leaves the flag set after every call,
        ' whether the build finished, was stopped or was skipped.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
