' Builds a sale analysis report for one item inside a ListView, with filters taken from
' ReportFilters by position: 0 item, 1 account mode, 2 account group, 3 account or category name,
' 4 MC mode, 5 MC group, 6 MC name, 7 and 8 date range. A single SQL query over tran2 is assembled
' from those filters and run through QueryExecutor, then each voucher row becomes a list row.
' Running totals are kept as strings in Throw_Total_Footer. ReportReload and the RefreshReport
' checkbox decide whether a call rebuilds the list or only resets state. The AppGlobals flags
' tmpentercnt and reportAbort are shared with the caller.
Imports ADODB

Partial Public Class MixReport

    Sub loadItem_Transaction_Sales(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                              ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                              ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, _
                              ByRef ReportReload As Boolean)
        Const date_format_AD As String = CompanyDateTypeAD
        Dim MasterCategoryGroup As GALRAZO.MasterService = AppGlobals.MasterData
        Dim tmpi As Long


        ' When refresh is ticked and a report was already loaded, nothing is rebuilt; the rows
        ' already in the list stay and only the flags and progress bar are reset.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with RefreshReport ticked takes the
            ' branch above instead of querying again.
            ReportReload = True
            Dim temp2_qty As Double, temp_rate As Double

            LableHading.Text = "Sale Analysis"

            Dim account_group As String = ""
            If ReportFilters.Item(1) = "GROUP" Then

                ' The group list is computed before the list is cleared because the account
                ' "GROUP" filter below splices it into the SQL.
                account_group = GetAllUnderGroup2(ReportFilters.Item(2), False)

            End If
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            clear_colunm_val(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim report_sq_qry As String = "", rsfetch As ADODB.Recordset = Nothing
            Dim vch_date_sql As String = ""

            ' The date condition builder depends on the company's calendar type; both take the raw
            ' from and to strings in filters 7 and 8.
            If AppGlobals.Comp_CompanyDateType = date_format_AD Then


                vch_date_sql = Date_Condition_SQL2(ReportFilters.Item(7), ReportFilters.Item(8))
            Else
                vch_date_sql = Date_Condition_SQL(ReportFilters.Item(7), ReportFilters.Item(8))
            End If





            rsfetch = New Recordset

            MastList.Columns.Add("Date", 90, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 90, HorizontalAlignment.Left)
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' Column layout is set first, so ListView_Form_Display works on the seven columns just
            ' added.
            ListView_Form_Display("itemSaleTrans", MastList)

            Dim ViewArray(10) As String, tmp_rate As Double = 0, tmp_amt As Double = 0, SalePrice As Double = 0

            ' Footer totals are reset again here, so accumulation in the loop always starts from
            ' empty strings.
            clear_colunm_val(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(0)
            If ReportFilters.Item(1) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters.Item(3)
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(1) = "ALL" Then
                Lbl_Header4.Text = "Account : All Accounts "
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                Lbl_Header4.Text = "Account : Selected "
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Account Category : " & ReportFilters.Item(3)
            End If

            If ReportFilters.Item(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(6)
            ElseIf ReportFilters.Item(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters.Item(5)
            ElseIf ReportFilters.Item(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            ElseIf ReportFilters.Item(4) = "SELECTED" Then
                Lbl_Header3.Text = "MC : Selected "
            End If
            ' Equal from and to values are labelled as a single month rather than a range.
            If ReportFilters.Item(7) = ReportFilters.Item(8) Then
                If AppGlobals.Comp_CompanyDateType = date_format_AD Then
                    Lbl_Header5.Text = "Report as Shown of : " & ReportFilters.Item(7) & " Month "
                Else
                    Lbl_Header5.Text = "Report as Shown of: " & ReportFilters.Item(7) & " Month "
                End If

            Else
                If AppGlobals.Comp_CompanyDateType = date_format_AD Then
                    Lbl_Header5.Text = "Date From : " & ReportFilters.Item(7) & " To : " & ReportFilters.Item(8)
                Else
                    Lbl_Header5.Text = "Date From : " & ReportFilters.Item(7) & " To : " & ReportFilters.Item(8)
                End If
            End If

            ' Party and unit names come from correlated lookups into master1, and quantity and
            ' amount are summed per group, so each result row is one voucher line total.
            report_sq_qry = "    select dated,vchno,vchcode,seriescode,vchtype," & _
                            " (select name from master1 as m where m.code=tran2.v80) as party," & _
                            " (select name from master1 as m where m.code=tran2.v4) as mainunit," & _
                            "  sum(v145 ) as mainqty,sum(v151)  as amt"

            ' Only trantype 1 rows of voucher types 9 and 3 in the date range are taken, for the
            ' item of master type 6 whose name or alias equals filter 0. Single quotes are doubled
            ' so a name such as O'Neil stays inside the SQL literal.
            report_sq_qry = report_sq_qry & " from tran2 where trantype=1 and vchtype in (9,3) and  " & vch_date_sql & "   and  mastercode1 in (select code from master1 where mastertype=6 and (name='" & Replace(ReportFilters.Item(0), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(0), "'", "''") & "'))"

            ' Account filters never test tran2 directly; they restrict vchcode to vouchers whose
            ' tran1 account matches, so every line of a matching voucher is kept. "ALL" adds no
            ' condition.
            If ReportFilters.Item(1) = "ONE" Then
                report_sq_qry = report_sq_qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters.Item(3), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(3), "'", "''") & "')) and vchtype in(9,3)  )  "
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                ' The trailing -1 closes the IN list after the text from GetAllUnderGroup2.
                report_sq_qry = report_sq_qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & account_group & " -1 ) )) "
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                report_sq_qry = report_sq_qry & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & " )) "
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                ' Category mode turns the category name into a code with MasterName2Code (type
                ' 101) and keeps accounts listed under that code in mastercategory.
                report_sq_qry = report_sq_qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterCategoryGroup.MasterName2Code(ReportFilters.Item(3), 101, 0) & ")) "
            End If
            If ReportFilters.Item(4) = "ONE" Then
                report_sq_qry = report_sq_qry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(6), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(6), "'", "''") & "') ) "
            ElseIf ReportFilters.Item(4) = "GROUP" Then
                report_sq_qry = report_sq_qry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetAllUnderGroup(ReportFilters.Item(5)) & "-1 )) "
            ElseIf ReportFilters.Item(4) = "ALL" Then
                report_sq_qry = report_sq_qry & ""
            ElseIf ReportFilters.Item(4) = "SELECTED" Then
                report_sq_qry = report_sq_qry & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
            End If
            ' v7 and v10 are in the grouping but not selected, so one voucher can yield several
            ' rows when those columns differ.
            report_sq_qry = report_sq_qry & "  group by v80,dated,vchno,vchcode,seriescode,vchtype,v4,v7,v10"


            rsfetch = QueryExecutor.RunSqlQueryReturn(report_sq_qry, 1)

            Dim last_vchcode As String = "", itemvar As Object = 0 : tmpi = 1

            While rsfetch.EOF = False

                ' Checked before each row, so setting reportAbort elsewhere stops the fill part
                ' way and keeps the rows added so far.
                If AppGlobals.reportAbort = True Then Exit While
                ' Progress is the share of rows handled: with 4 records the bar reads 25, 50, 75,
                ' 100.
                PrgressBar.Value = (tmpi / rsfetch.RecordCount) * 100 : tmpi = tmpi + 1


                ViewArray(0) = "" : ViewArray(1) = "" : ViewArray(2) = "" : ViewArray(3) = "" : ViewArray(4) = "" : ViewArray(5) = "" : ViewArray(6) = ""
                ViewArray(7) = "" : ViewArray(8) = "" : ViewArray(9) = ""


                SalePrice = 0 : temp_rate = 0 : temp2_qty = 0
                ' Quantity is always negated. The amount is kept for type 9 and negated for type
                ' 3, for example type 9 with mainqty -5 and amt 500 gives qty 5 and amount 500,
                ' type 3 with mainqty 2 and amt 200 gives qty -2 and amount -200.
                If rsfetch.Fields("vchtype").Value = 9 Then
                    temp_rate = rsfetch.Fields("amt").Value
                    temp2_qty = rsfetch.Fields("mainqty").Value * -1
                Else
                    temp_rate = rsfetch.Fields("amt").Value * -1
                    temp2_qty = rsfetch.Fields("mainqty").Value * -1
                End If


                If AppGlobals.Comp_CompanyDateType = date_format_AD Then
                    ViewArray(0) = GetVchDateFormat(CDate(rsfetch.Fields("dated").Value))
                Else
                    ViewArray(0) = Format(rsfetch.Fields("dated").Value, "dd/MM/yyyy")
                End If

                If IsDBNull(rsfetch.Fields("party").Value) = False Then ViewArray(1) = rsfetch.Fields("party").Value
                If IsDBNull(rsfetch.Fields("vchno").Value) = False Then ViewArray(2) = Trim(rsfetch.Fields("vchno").Value)

                ViewArray(3) = FormatDecimal(temp2_qty, InventorySettings.QtyDecimal)
                ' Footer slots may hold empty strings after clearing, so they are seeded with "0"
                ' before CDbl.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = "0"
                Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + temp2_qty, InventorySettings.QtyDecimal)
                If IsDBNull(rsfetch.Fields("mainunit").Value) = False Then _
                         ViewArray(4) = rsfetch.Fields("mainunit").Value

                ' itemvar walks the columns: price goes to index 5, then the amount to index 6,
                ' and the amount total to footer slot 6.
                itemvar = 5
                If temp2_qty <> 0 Then
                    ' Price is amount divided by quantity, rounded to the currency decimals: 500 /
                    ' 5 gives 100. Both signed examples above give 100 because their signs cancel.
                    SalePrice = FormatDecimal(temp_rate / temp2_qty, DefaultInfoSettings.CurrencyDecimalPlace)

                    If SalePrice > 0 Then
                        ViewArray(CInt(itemvar)) = FormatDecimal(SalePrice, 2)
                        itemvar = itemvar + 1
                    Else
                        ViewArray(CInt(itemvar)) = FormatDecimal(SalePrice, 2)
                        itemvar = itemvar + 1
                    End If

                Else
                    ' A zero quantity would divide by zero, so the price shows as zero instead.
                    ViewArray(CInt(itemvar)) = FormatDecimal(0.0, DefaultInfoSettings.CurrencyDecimalPlace)
                    itemvar = itemvar + 1

                End If


                ViewArray(CInt(itemvar)) = FormatDecimal(temp_rate, DefaultInfoSettings.CurrencyDecimalPlace)


                If Len(Trim(Throw_Total_Footer(itemvar))) = 0 Then Throw_Total_Footer(itemvar) = "0"
                Throw_Total_Footer(CInt(itemvar)) = FormatDecimal(CDbl(Throw_Total_Footer(CInt(itemvar))) + temp_rate, DefaultInfoSettings.CurrencyDecimalPlace)

                Dim lvi17 As New ListViewItem(ViewArray)

                ' The tag packs the voucher's code, series and type as
                ' "vchcode;seriescode;vchtype;", for example "120;1;9;", for later use of the
                ' selected row.
                lvi17.Tag = rsfetch.Fields("vchcode").Value & ";" & rsfetch.Fields("seriescode").Value & ";" & rsfetch.Fields("vchtype").Value & ";"

                MastList.Items.Add(lvi17)


                rsfetch.MoveNext()
            End While
        End If


        ' Reached on both paths; it marks the report finished by setting both shared flags and
        ' hiding the progress bar.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
