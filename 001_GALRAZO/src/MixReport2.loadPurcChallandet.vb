' Fills a details ListView with pending purchase challans and their adjustments for a party, item,
' reference code, series and date range, with optional material centre and price/amount columns.
' loadPurcChallandet either stops early when a refresh is requested on a report already loaded, or
' rebuilds the columns and builds one of two UNION ALL queries from ReportFilters. It then sets
' the header labels and reads the recordset row by row. Each row is written into one string array
' whose index must follow the column layout built earlier, and the quantity and amount cells are
' totalled into Throw_Total_Footer at the same index. SqlColumnName wraps the filter-chosen
' item-name column in brackets before it goes into the SQL.
Imports ADODB
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 account name, 1 material-centre flag "Y", 2 feeds the
    ''' mccode lookups and the name/alias match on partycode, 3 series name, 4 and 5 the inclusive
    ''' from/to dates, 6 the master1 column shown as item name, 7 item name, 8 price/amount flag
    ''' "Y", 9 the numeric refcode. ReportReload is ByRef so the caller keeps the flag this method
    ''' sets.
    ''' </summary>
    Sub loadPurcChallandet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose change_ACC_Date over plain
        ' dd-MM-yyyy for both the header range and each row's date.
        Const ACCDate As String = CompanyDateTypeAD
        Dim lvwColHdrText() As String, lvitm As ListViewItem, i As Integer
        Dim C As Object
        ' A refresh request on a report that is already loaded does not rebuild the list. It only
        ' sets the shared flags and hides the progress bar, and the same steps run again after End
        ' If.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work, so the next call with RefreshReport checked takes the short
            ' path above.
            ReportReload = True

            LableHading.Text = "Pending Purchase Challan Statement- Details"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call clear_Labels_Headers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' The same "Y" test picks the query variant and decides whether a material-centre cell
            ' is filled per row. All three places must agree or the cells shift one column.
            If ReportFilters.Item(1) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' Adds two trailing columns, which are filled only under the matching test on item 8
            ' in the row loop.
            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' ReDim takes an upper bound, so the array has one slot more than there are columns.
            ReDim lvwColHdrText(MastList.Columns.Count)
            i = 0

            Dim QrySelect As String
            ' Both variants are a UNION ALL of two grouped parts. Method 1 rows carry opqty 0 and
            ' qty1 = summed Mainqty of method 1, vchtype 4 rows for the same item and refcode.
            ' Method 2 rows carry that same sum as opqty and qty1 = their own voucher's method 2
            ' Mainqty.
            If (ReportFilters.Item(1) = "Y") Then
                QrySelect = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & SqlColumnName(ReportFilters.Item(6)) &
                     " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname," &
                     " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as qty1,"
                QrySelect = QrySelect & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                QrySelect = QrySelect & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  " &
                        " and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ") as amt "
                ' CLng makes only a number reach the SQL, and a non-numeric item 9 throws here
                ' before any query runs.
                QrySelect = QrySelect & "  from vchitemref where method=1 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & " "
                QrySelect = QrySelect & "  and dated>=" & SqlDateFormat(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & SqlDateFormat(CDate(ReportFilters.Item(5)), 0, False) & ""
                ' Single quotes are doubled so the name can sit inside the SQL string literal and
                ' match either name or alias.
                QrySelect = QrySelect & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
                ' Only the exact text "--All Series--" skips the series filter. Any other text is
                ' turned into a series code and limits vouchers through tran1.
                If (ReportFilters.Item(3) = "--All Series--") Then
                    QrySelect = QrySelect & ""
                Else
                    QrySelect = QrySelect & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                ' Grouping folds several vchitemref lines for the same item on one voucher into
                ' one report row. The derived table needs the alias v.
                QrySelect = QrySelect & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,partycode) as v "
                QrySelect = QrySelect & " union all "
                QrySelect = QrySelect & " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & SqlColumnName(ReportFilters.Item(6)) &
                     " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname," &
                     " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as opqty," &
                     "(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   " &
                      " and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and ip.vchcode=vchitemref.vchcode) as qty1,"
                QrySelect = QrySelect & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                QrySelect = QrySelect & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  " &
                        " and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ") as amt "
                QrySelect = QrySelect & "  from vchitemref where method=2 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & " "
                QrySelect = QrySelect & "  and dated>=" & SqlDateFormat(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & SqlDateFormat(CDate(ReportFilters.Item(5)), 0, False) & ""
                QrySelect = QrySelect & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') ) and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
                If (ReportFilters.Item(3) = "--All Series--") Then
                    QrySelect = QrySelect & ""
                Else
                    QrySelect = QrySelect & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                ' This ORDER BY applies to the combined UNION result, so challans and their
                ' adjustments appear together by date, voucher number and refcode.
                QrySelect = QrySelect & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,partycode) as v order by dated,vchno,refcode"
            Else
                ' Same two-part query without mccode. It has no mcname column and no
                ' material-centre conditions, which matches the loop skipping that cell when item
                ' 1 is not "Y".
                QrySelect = "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & SqlColumnName(ReportFilters.Item(6)) &
                     " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname," &
                     " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as qty1,"
                QrySelect = QrySelect & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                QrySelect = QrySelect & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  " &
                        " and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ") as amt "
                QrySelect = QrySelect & "  from vchitemref where method=1 and rectype in( " & 25 & ") "
                QrySelect = QrySelect & "  and dated>=" & SqlDateFormat(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & SqlDateFormat(CDate(ReportFilters.Item(5)), 0, False) & " and refcode = " & CLng(ReportFilters.Item(9)) & " "
                QrySelect = QrySelect & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                If (ReportFilters.Item(3) = "--All Series--") Then
                    QrySelect = QrySelect & ""
                Else
                    QrySelect = QrySelect & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                QrySelect = QrySelect & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,partycode) as v "
                QrySelect = QrySelect & " union all "
                QrySelect = QrySelect & " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & SqlColumnName(ReportFilters.Item(6)) &
                         " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname," &
                     " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & ")as opqty," &
                     "(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   " &
                     " and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " and ip.vchcode=vchitemref.vchcode) as qty1,"
                QrySelect = QrySelect & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                QrySelect = QrySelect & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  " &
                        " and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(7), 6, 0) & " ) as amt "
                QrySelect = QrySelect & "  from vchitemref where method=2 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & ""
                QrySelect = QrySelect & "  and dated>=" & SqlDateFormat(CDate(ReportFilters.Item(4)), 0, False) & " and dated<=" & SqlDateFormat(CDate(ReportFilters.Item(5)), 0, False) & ""
                QrySelect = QrySelect & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                If (ReportFilters.Item(3) = "--All Series--") Then
                    QrySelect = QrySelect & ""
                Else
                    QrySelect = QrySelect & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                QrySelect = QrySelect & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,partycode) as v order by dated,vchno,refcode"
            End If
            Call clear_Labels_Headers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Header labels show the filter text as entered, not the codes resolved for the query.
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(7)
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3)
            If AppGlobals.Comp_CompanyDateType = ACCDate Then
                Lbl_Header5.Text = "From : " + change_ACC_Date(CDate(ReportFilters.Item(4))) + " To : " + change_ACC_Date(CDate(ReportFilters.Item(5)))
            Else
                Lbl_Header5.Text = "From : " + Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") + " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
            End If

            Dim RS2 As New ADODB.Recordset
            ' The recordset from RunSqlQueryReturn replaces the one created on the line above.
            RS2 = QueryExecutor.RunSqlQueryReturn(QrySelect, 1)

            ' Starts at 1 so the first row already advances the bar. With 4 records the values are
            ' 25, 50, 75, 100, and a fraction such as 1/3*100 is rounded when stored in the
            ' Integer Value.
            reccnt = 1
            Do While Not RS2.EOF
                ' Checked before each row. When True, the remaining rows are skipped and the rows
                ' already added stay in the list.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = reccnt / RS2.RecordCount * 100
                reccnt = reccnt + 1
                ' Clears every slot so a value from the previous row cannot remain in a cell this
                ' row leaves blank, such as the price cells skipped for a null qty1.
                For C = 0 To MastList.Columns.Count - 1
                    lvwColHdrText(C) = ""
                Next C
                If AppGlobals.Comp_CompanyDateType = ACCDate Then
                    lvwColHdrText(0) = change_ACC_Date(CDate(RS2.Fields("dated").Value))
                Else
                    lvwColHdrText(0) = Format(RS2.Fields("dated").Value, "dd-MM-yyyy")
                End If

                lvwColHdrText(1) = Trim(RS2.Fields("vchno").Value)
                lvwColHdrText(2) = MasterData.Vchtype2ShortName(RS2.Fields("vchtype").Value)
                lvwColHdrText(3) = RS2.Fields("pname").Value
                ' From here i follows the column being filled. With the material centre shown:
                ' item 4, centre 5, quantities 6 and 7, unit 8, price 9, amount 10. Without it,
                ' each of these from the quantities on is one lower.
                i = 4

                lvwColHdrText(i) = RS2.Fields("Iname").Value
                i = i + 1
                If ReportFilters.Item(1) = "Y" Then
                    ' A null mcname still uses its slot so the later cells keep their column
                    ' positions.
                    If IsDBNull(RS2.Fields("mcname").Value) Then
                        lvwColHdrText(i) = ""
                        i = i + 1
                    Else
                        lvwColHdrText(i) = RS2.Fields("mcname").Value
                        i = i + 1
                    End If
                End If
                ' Both quantity branches always advance i, so the unit lands in the same column
                ' whatever the sign. Zero or positive goes to Challan Qty, and a negative value
                ' goes to Adj. Qty as its absolute value, so -20 shows as 20.
                If Not IsDBNull(RS2.Fields("qty1").Value) Then
                    If (RS2.Fields("qty1").Value >= 0) Then
                        lvwColHdrText(i) = RoundNum(RS2.Fields("qty1").Value, 2)
                        ' A blank footer slot is seeded with 0 so CDbl can add to it. The total is
                        ' rounded to 2 places after each row.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundNum(CDbl(Throw_Total_Footer(i)) + CDbl(RS2.Fields("qty1").Value), 2)
                        i = i + 1
                    Else
                        lvwColHdrText(i) = ""
                        i = i + 1
                    End If

                    If (RS2.Fields("qty1").Value < 0) Then
                        lvwColHdrText(i) = RoundNum(RS2.Fields("qty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundNum(CDbl(Throw_Total_Footer(i)) + CDbl(RS2.Fields("qty1").Value * (-1)), 2)
                        i = i + 1
                    Else
                        lvwColHdrText(i) = ""
                        i = i + 1
                    End If
                Else
                    ' A null qty1 leaves both quantity cells empty and adds nothing to either
                    ' footer total.
                    lvwColHdrText(i) = ""
                    i = i + 1
                    lvwColHdrText(i) = ""
                    i = i + 1
                End If
                lvwColHdrText(i) = RS2.Fields("unit").Value
                i = i + 1
                If ReportFilters.Item(8) = "Y" Then
                    ' For a negative qty1 the rate is the challan amount over the challan
                    ' quantity, applied to the adjusted quantity. With amt 500, opqty 50 and qty1
                    ' -20, the price is 10 and the amount is 200. A null qty1 leaves both cells
                    ' blank. Otherwise the price is amt / qty1 and the amount is amt itself.
                    If IsDBNull(RS2.Fields("qty1").Value) Then
                        ' Skipping two slots leaves price and amount blank, because the array was
                        ' cleared at the start of the row.
                        i = i + 2
                    ElseIf (RS2.Fields("qty1").Value < 0) Then
                        lvwColHdrText(i) = RoundNum((RS2.Fields("amt").Value / RS2.Fields("opqty").Value), 2)
                        i = i + 1
                        lvwColHdrText(i) = RoundNum((RS2.Fields("amt").Value / RS2.Fields("opqty").Value) * (RS2.Fields("qty1").Value * (-1)), 2)
                        ' The footer for the amount column sums the adjusted amounts computed for
                        ' negative rows plus the raw amt of the other rows.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundNum(CDbl(Throw_Total_Footer(i)) + CDbl((RS2.Fields("amt").Value / RS2.Fields("opqty").Value) * (RS2.Fields("qty1").Value * (-1))), 2)
                        i = i + 1
                    Else
                        lvwColHdrText(i) = RoundNum((RS2.Fields("amt").Value / RS2.Fields("qty1").Value), 2)
                        i = i + 1
                        lvwColHdrText(i) = RoundNum((RS2.Fields("amt").Value), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = RoundNum(CDbl(Throw_Total_Footer(i)) + CDbl(RS2.Fields("amt").Value), 2)
                        i = i + 1
                    End If
                End If
                ' The cleared array becomes the row's cells in column order.
                lvitm = New ListViewItem(lvwColHdrText)
                ' The Tag stores vchcode, series and vchtype joined by semicolons, with a trailing
                ' semicolon.
                lvitm.Tag = RS2.Fields("Vchcode").Value & ";" & RS2.Fields("series").Value & ";" & RS2.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvitm)
                RS2.MoveNext()
            Loop
        End If
        ' Runs after both branches, so every call ends with these flags True and the progress bar
        ' hidden. DoEvents lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Trims the name, doubles any closing bracket and wraps the result in brackets, so it is used
    ''' as one column identifier. For example "Print Name" becomes "[Print Name]" and "a]b" becomes
    ''' "[a]]b]".
    ''' </summary>
    Private Shared Function SqlColumnName(ByVal columnName As Object) As String
        Return "[" & Replace(Trim(CStr(columnName)), "]", "]]") & "]"
    End Function
End Class
