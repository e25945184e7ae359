' Builds a party group wise sales listing for one party over the selected vouchers, filling a
' details ListView with one row per grouped voucher line and keeping running totals for the
' footer. The method first decides whether a rebuild is needed, then resets headings and footers,
' defines the columns, and runs a single grouped SQL query against tran2 with name and GST
' lookups. It walks the recordset, applying sign rules chosen by the sales mode in
' ReportFilters(7), and adds each row. Throw_Total_Footer is shared with the footer labels and
' indexed by the same column positions as the row. AppGlobals.reportAbort is polled on every row,
' and both flags are reset when the method exits.
Partial Public Class MixReport


    Public Sub loadSalesPartyGroupWiseStandardDateRange2(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpentercnt As Long

        ' With the refresh box ticked and the report already loaded, the existing rows are left as
        ' they are and the method jumps straight to the common exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents() : GoTo ExitReport
        End If
        ' Marks the report as loaded, so a later call with the refresh box ticked returns early.
        ReportReload = True

        Dim n As Integer
        LableHading.Text = "Party Group Wise Sales (Date Range)" : MastList.Items.Clear() : MastList.Columns.Clear()
        MastList.Refresh() : Call resettotalfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Dated", 80, HorizontalAlignment.Right) : MastList.Columns.Add("VchNo.", 80, HorizontalAlignment.Right)
        MastList.Columns.Add("Vchtype", 80, HorizontalAlignment.Right) : MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Units", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        ' The GST column is added only when ReportFilters(9) is "Y". The row-building code below
        ' checks the same flag, so column count and cell count stay matched.
        If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("GST", 100, HorizontalAlignment.Right)
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        Call FillTmp("SalesPartyGroupWiseStandardDateRange2", MastList)
        ' Only entries 0 to 15 of tLine are cleared for each row. A row fills at most eight of
        ' them: indices 0 to 6, plus 7 when GST is on.
        Dim tLine(150) As String : Dim lvitem As Windows.Forms.ListViewItem
        Dim vName As String : Dim vQty As Double, vunit As String
        Dim vAmt As Double : Dim saleGst As Double : Dim d As ADODB.Recordset

        ' The inner query sums quantity (v145) and amount (v151) per date, voucher, series, party,
        ' unit and voucher type. The outer select only renames and orders the columns.
        Dim SqlQuery As String = "   select dated,vchno,vchcode,seriescode,pname,v80,qty,amt,unit,vchtype,Salegst1 from(select dated,vchno,vchcode,seriescode, v80,vchtype,"
        SqlQuery = SqlQuery & " (select name from master1 as m where m.code=tran2.v80) as Pname,"
        SqlQuery = SqlQuery & " sum(v145) as qty,sum(v151) as amt,(select name from master1 as m where m.code=tran2.v4) as unit"
        ' A correlated subquery totals IGST, CGST and SGST for the same party, voucher type and
        ' voucher code, then negates it. When there are no GSTSummary rows it yields NULL, and
        ' saleGst then stays 0.
        SqlQuery = SqlQuery & "  ,(select  sum(igstamt+cgstamt+sgstamt) * -1 from GSTSummary as g where g.partycode=tran2.v80 and vchtype=tran2.vchtype and vchcode = tran2.vchcode  ) as Salegst1  "
        SqlQuery = SqlQuery & " from tran2 where trantype=1 and "

        ' The optional group filter turns the names held in ReportFilters(1) into a code list
        ' through MasterData.MasterName2Code.
        If ReportFilters(0) = "Y" Then SqlQuery = SqlQuery & "  mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") and "
        If ReportFilters(7) = "Sales Only" Then SqlQuery = SqlQuery & "   vchtype = 9"
        If ReportFilters(7) = "Sales Return Only" Then SqlQuery = SqlQuery & "   vchtype = 3"
        If ReportFilters(7) = "Net Sale" Then SqlQuery = SqlQuery & "   vchtype  in (9,3)"
        If ReportFilters(7) = "Sales And Sales Return" Then SqlQuery = SqlQuery & "   vchtype  in (9,3)"
        ' The party code is converted with CLng and written with the invariant culture, so it
        ' enters the SQL as a plain integer literal. A non-numeric value makes CLng throw before
        ' any query runs.
        SqlQuery = SqlQuery & " and v80=" & CLng(ReportFilters(10)).ToString(Globalization.CultureInfo.InvariantCulture) & " group by dated,vchno,vchcode,seriescode,v80,v4,vchtype ) as v order by dated,vchcode,vchno,vchtype"
        d = New ADODB.Recordset : d = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1) : tmpentercnt = 1

        Do While d.EOF = False
            If AppGlobals.reportAbort = True Then Exit Do
            ' Progress is the share of records read so far. For example, on the 3rd of 12 records,
            ' 3 / 12 * 100 gives 25.
            PrgressBar.Value = (tmpentercnt / d.RecordCount) * 100 : tmpentercnt = tmpentercnt + 1
            tLine(0) = "" : tLine(1) = "" : tLine(2) = "" : tLine(3) = "" : tLine(4) = ""
            tLine(5) = "" : tLine(6) = "" : tLine(7) = "" : tLine(8) = "" : tLine(9) = ""
            tLine(10) = "" : tLine(11) = "" : tLine(12) = "" : tLine(13) = "" : tLine(14) = "" : tLine(15) = ""


            ' Per-row values are reset so that a NULL field gives 0 or blank instead of carrying
            ' over the previous row's value.
            n = 0 : vName = "" : vQty = 0 : vunit = "" : vAmt = 0 : saleGst = 0

            ' pname comes from a subquery and is NULL when v80 has no master1 row.
            If IsDBNull(d.Fields("pname").Value) = False Then vName = d.Fields("pname").Value

            ' Quantity signs: in every mode except "Sales Return Only", the summed quantity is
            ' negated. For example, a Net Sale row of type 9 with qty -5 shows 5.
            If ReportFilters(7) = "Sales Only" Then
                If d.Fields("vchtype").Value = 9 Then
                    If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value * -1
                Else
                    If d.Fields("vchtype").Value = 3 Then
                        If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value * -1
                    End If
                End If
            ElseIf ReportFilters(7) = "Sales Return Only" Then
                If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value
            ElseIf ReportFilters(7) = "Net Sale" Then
                If d.Fields("vchtype").Value = 9 Then
                    If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value * -1
                Else
                    If d.Fields("vchtype").Value = 3 Then
                        If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value * -1
                    End If
                End If

            ElseIf ReportFilters(7) = "Sales And Sales Return" Then
                If d.Fields("vchtype").Value = 9 Then
                    If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value * -1
                Else
                    If d.Fields("vchtype").Value = 3 Then
                        If IsDBNull(d.Fields("qty").Value) = False Then vQty = d.Fields("qty").Value * -1
                    End If
                End If
            End If

            If IsDBNull(d.Fields("unit").Value) = False Then vunit = d.Fields("unit").Value

            ' Amount and GST signs depend on both mode and voucher type. In Net Sale, a type 9 row
            ' with amt 1000 stays 1000, while a type 3 row with amt 200 becomes -200.
            If ReportFilters(7) = "Sales Only" Then
                If d.Fields("vchtype").Value = 9 Then
                    If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value
                    If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value

                Else
                    If d.Fields("vchtype").Value = 3 Then
                        If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value * -1
                        If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value * -1
                    End If
                End If

            ElseIf ReportFilters(7) = "Sales Return Only" Then
                If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value
                If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value * -1
            ElseIf ReportFilters(7) = "Net Sale" Then
                If d.Fields("vchtype").Value = 9 Then
                    If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value
                    If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value

                Else
                    If d.Fields("vchtype").Value = 3 Then
                        If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value * -1
                        If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value * -1
                    End If
                End If
            ElseIf ReportFilters(7) = "Sales And Sales Return" Then
                If d.Fields("vchtype").Value = 9 Then
                    If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value
                    If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value

                Else
                    If d.Fields("vchtype").Value = 3 Then
                        If IsDBNull(d.Fields("amt").Value) = False Then vAmt = d.Fields("amt").Value * -1
                        If IsDBNull(d.Fields("Salegst1").Value) = False Then saleGst = d.Fields("Salegst1").Value
                    End If
                End If
            End If

            ' The date format follows the company's date type. Otherwise it is fixed as
            ' day-month-year.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                tLine(n) = Vch_GetProperDatestr(d.Fields("dated").Value)
            Else
                tLine(n) = Format(d.Fields("dated").Value, "dd-MM-yyyy")
            End If

            ' n is the column index. It advances after every cell, so footer slots 4, 6 and 7 line
            ' up with the Qty, Amount and GST columns.
            n = n + 1
            tLine(n) = Trim(d.Fields("vchno").Value)
            n = n + 1
            tLine(n) = MasterData.Vchtype2ShortName(d.Fields("vchtype").Value)
            n = n + 1
            tLine(n) = vName
            n = n + 1
            tLine(n) = dblFormat(vQty, 2)
            ' A blank footer slot is seeded with 0 before adding, because a blank string cannot be
            ' converted to a number in the addition below. For example, a blank slot plus 5 is
            ' stored as dblFormat(5, 2).
            If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
            Throw_Total_Footer(n) = dblFormat(Throw_Total_Footer(n) + vQty, 2)
            n = n + 1
            tLine(n) = vunit
            n = n + 1
            tLine(n) = dblFormat(vAmt, 2)
            If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
            Throw_Total_Footer(n) = dblFormat(Throw_Total_Footer(n) + vAmt, 2)
            n = n + 1
            If ReportFilters(9) = "Y" Then
                tLine(n) = dblFormat(saleGst, 2)
                If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                Throw_Total_Footer(n) = dblFormat(Throw_Total_Footer(n) + saleGst, 2)
                n = n + 1
            End If

            ' The ListViewItem takes its first cell as the item text and the rest as subitems, in
            ' tLine order.
            lvitem = New Windows.Forms.ListViewItem(tLine)
            ' The tag holds the voucher code, type and series code, each followed by a semicolon,
            ' for example "1045;9;2;".
            lvitem.Tag = d.Fields("vchcode").Value & ";" & d.Fields("vchtype").Value & ";" & d.Fields("seriescode").Value & ";"
            MastList.Items.Add(lvitem)
            d.MoveNext()
        Loop
        d.Close()
' Both the normal finish and the early return arrive here. Setting reportAbort to True also stops
' any loop that checks it.
ExitReport:
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
