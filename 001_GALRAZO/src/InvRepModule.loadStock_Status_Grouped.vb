' Fills a ListView with a stock status report, with one row per stock group, or per sub-group and
' item when a single group is chosen. Filter values arrive by position in ReportFilters and drive
' the header labels, the column layout, the SQL that picks the masters and the closing stock call
' made for each row. Each row's quantity, and optionally its amount, comes from splitting a
' semicolon-separated result. Running totals build up in Throw_Total_Footer at the same index as
' the row's cell. Each row's Tag holds a drill-down report name plus the filters, and the totals
' go to WriteFinalFooters after the last row.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class InvRepModule
        Public Sub loadStock_Status_Grouped(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean, Optional ByVal Reptype As Integer = 0)
            Dim bkEnterCntCurrRecord As Long
            ' When refresh is checked and a load has already run, the sub only resets the shared
            ' flags and hides the progress bar, so the existing list stays. ReportReload is set
            ' True just below, so the next such call takes this branch.
            If RefreshReport.Checked = True And ReportReload = True Then
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                System.Windows.Forms.Application.DoEvents()
                Exit Sub
            End If
            ReportReload = True

            LableHading.Text = "Stock Status (Grouped)"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            RptHeadingUpdate(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(0) sets the group scope. "GROUP" also switches Reptype to 1, which
            ' adds the Type and Unit columns and mixes items into the rows.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "Group : All Groups"
            ElseIf ReportFilters(0) = "Only Primary Group" Then
                Lbl_Header4.Text = "Group : Only Primary Group"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
                Reptype = 1
            End If

            If ReportFilters(2) = "ALL" Then
                Lbl_Header3.Text = "MC : All MC"
            ElseIf ReportFilters(2) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters(3)
            ElseIf ReportFilters(2) = "GROUP" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(4)
            End If

            ' ReportFilters(5) is the as-on date. It is shown through AD2BS when the company uses
            ' the BS date type, otherwise as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_BS Then
                Lbl_Header5.Text = "Report as on : " & AD2BS(ReportFilters(5))
            Else
                Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            ' The column order must match the order the loop fills cells: name, then Type and Unit
            ' only when Reptype is nonzero, then Qty, then Avg Price and Amount when
            ' ReportFilters(7) is "Y". For example, Reptype 1 with amounts gives six columns, with
            ' Qty at index 3.
            If Reptype = 0 Then
                MastList.Columns.Add("Group Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Group/Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 120, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Avg Price  ", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount ", 120, HorizontalAlignment.Right)
            End If
            WriteHeader(MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The footer layout key follows the report type, so the single-group layout with its
            ' extra columns gets its own footer definition.
            If Reptype <> 0 Then
                WriteFooterNew("ClosingStockGroupWisenew", MastList)
            Else
                WriteFooterNew("ClosingStockGroupWise", MastList)
            End If

            ' This array is reused for every row, and slots 0 to 7 are blanked at the start of
            ' each pass, which covers the six cells a row can fill at most.
            Dim Itms4Qry(0 To 13) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim TtlLi As System.Windows.Forms.ListViewItem
            Dim J As Double
            Dim StkValueMethod As Integer = 3

            StkValueMethod = InventorySettings.StkValueMethod

            Dim OpnBal As Double = 0
            Dim OpnAmount As Double = 0
            Dim TmpFilter As String = "  "

            ' ReportFilters(6) is spliced into the SQL as the expression selected as name1, the
            ' shown name. In the single-group query, groups and items whose parentgrp is the
            ' chosen group are both taken. mntstk is b18 for items and 1 for groups, so the mntstk
            ' <> 0 filter can drop only items. Ordering by mastertype lists groups before items.
            If ReportFilters(0) = "ALL" Then
                TmpFilter = " select code ," & ReportFilters(6) & " as name1,name,mastertype from master1  where mastertype=5    order by name"
            ElseIf ReportFilters(0) = "Only Primary Group" Then
                TmpFilter = " select code ," & ReportFilters(6) & " as name1,name,mastertype from master1  where mastertype=5 and parentgrp = 0   order by name"
            ElseIf ReportFilters(0) = "GROUP" Then
                TmpFilter = " select * from  (select code ," & ReportFilters(6) & " as name1,name,mastertype,(select name from master1 where code = m1.v1) as unit,iif(mastertype = 6,b18,1) as mntstk  from master1 as m1 where  mastertype in (5,6) and parentgrp =" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") as vv where mntstk <> 0 order by mastertype,name"
            End If

            Dim Rscd As New ADODB.Recordset
            bkEnterCntCurrRecord = 1
            Dim OpnBalArr(0 To 4) As String
            Rscd = AppGlobals.RunSqlQueryReturn(TmpFilter, 1)
            MastList.BeginUpdate()

            If Rscd.RecordCount > 0 Then
                Do While Rscd.EOF = False
                    ' Progress is the share of records handled so far. With 40 records, the 10th
                    ' record sets the bar to 25.
                    PrgressBar.Value = (bkEnterCntCurrRecord / Rscd.RecordCount) * 100
                    bkEnterCntCurrRecord = bkEnterCntCurrRecord + 1
                    Itms4Qry(0) = ""
                    Itms4Qry(1) = ""
                    Itms4Qry(2) = ""
                    Itms4Qry(3) = ""
                    Itms4Qry(4) = ""
                    Itms4Qry(5) = ""
                    Itms4Qry(6) = ""
                    Itms4Qry(7) = ""

                    J = 0

                    OpnBal = 0
                    OpnAmount = 0

                    ' Groups (mastertype 5) get their figure from ClosingStockLastYear and items
                    ' from ClosingStockItemOnDateBatchWise, with the same arguments. Each returns
                    ' a "qty;amount" string, and the amount part is read only when amounts are
                    ' requested.
                    If Rscd.Fields("mastertype").Value = 5 Then
                        OpnBalArr = Split(ClosingStockLastYear(Rscd.Fields("code").Value, ReportFilters(5), ReportFilters(2), ReportFilters(3), ReportFilters(4), AppGlobals.TempSelectedMC, ReportFilters(7), False, ""), ";")
                        OpnBal = OpnBalArr(0)
                        If ReportFilters(7) = "Y" Then OpnAmount = OpnBalArr(1)
                    Else
                        OpnBalArr = Split(ClosingStockItemOnDateBatchWise(Rscd.Fields("code").Value, ReportFilters(5), ReportFilters(2), ReportFilters(3), ReportFilters(4), AppGlobals.TempSelectedMC, ReportFilters(7), False, ""), ";")
                        OpnBal = OpnBalArr(0)
                        If ReportFilters(7) = "Y" Then OpnAmount = OpnBalArr(1)
                    End If

                    ' J walks the cell index, so the same index also addresses the matching footer
                    ' total.
                    Itms4Qry(J) = Rscd.Fields("name1").Value
                    J = J + 1
                    If Reptype <> 0 Then
                        ' Groups show "Group" with an empty unit, and items show "Item" with the
                        ' unit name from the subquery.
                        If Rscd.Fields("mastertype").Value = 5 Then
                            Itms4Qry(J) = "Group"
                            J = J + 1
                            Itms4Qry(J) = ""
                            J = J + 1
                        Else
                            Itms4Qry(J) = "Item"
                            J = J + 1
                            Itms4Qry(J) = Rscd.Fields("unit").Value
                            J = J + 1
                        End If
                    End If

                    Itms4Qry(J) = RoundQty(OpnBal, InventorySettings.QtyDecimal)
                    ' Footer slots start blank. A blank slot is set to 0 before adding, and Option
                    ' Strict Off lets the string total take part in the sum. For example, "12.5"
                    ' plus 3 stores 15.5.
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = RoundQty(Throw_Total_Footer(J) + OpnBal, InventorySettings.QtyDecimal)
                    J = J + 1
                    If ReportFilters(7) = "Y" Then
                        ' A row's average price is its amount divided by its quantity, for example
                        ' 500 / 20 = 25.
                        Itms4Qry(J) = RoundAmount(OpnAmount / OpnBal, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        J = J + 1
                        ' The amount total is added at this index, and the price slot just before
                        ' it is then recomputed from the running totals, so it is never a sum of
                        ' row prices.
                        Itms4Qry(J) = RoundAmount(OpnAmount, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = RoundAmount(Throw_Total_Footer(J) + OpnAmount, DefaultInfoSettings.CurrencyDecimalPlace)
                        ' The footer's price is the total amount over the total quantity.
                        Throw_Total_Footer(J - 1) = RoundAmount(Throw_Total_Footer(J) / Throw_Total_Footer(J - 2), DefaultInfoSettings.CurrencyDecimalPlace)
                        J = J + 1
                    End If

                    TtlLi = New System.Windows.Forms.ListViewItem(Itms4Qry)
                    ' Items are coloured to set them apart from the group rows above them.
                    If Rscd.Fields("mastertype").Value = 6 Then TtlLi.ForeColor = System.Drawing.Color.Chocolate
                    ' The Tag is a semicolon-joined string whose first field names the report to
                    ' open for the row. A group reopens this grouped report scoped to that group
                    ' through the "GROUP" filter. An item opens the item-wise stock ledger, with
                    ' the books-from date placed before the as-on date. Both use the stored name
                    ' field, not the name1 display expression.
                    If Rscd.Fields("mastertype").Value = 5 Then
                        TtlLi.Tag = "ClosingStockGroupWisenew" & _
                             ";" & "GROUP" & _
                              ";" & Rscd.Fields("Name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & _
                             ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & _
                             ";" & ReportFilters(9) & ";"
                    Else
                        TtlLi.Tag = "StockLedgerItemWise" & _
                           ";" & Rscd.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & _
                           ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & _
                           ";" & ReportFilters(9) & ";"
                    End If
                    MastList.Items.Add(TtlLi)
                    Rscd.MoveNext()
                Loop
                ' The returned array replaces Throw_Total_Footer. This runs only when the query
                ' returned rows.
                Throw_Total_Footer = WriteFinalFooters(MastList, Throw_Total_Footer)
            End If


            ' This closes the BeginUpdate above and runs even when the query returned no rows, so
            ' the list always resumes drawing.
            MastList.EndUpdate()

            ' This is the same cleanup as the early exit: it sets both shared flags, hides the bar
            ' and lets pending UI messages run.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        End Sub

End Class
