' Builds the item purchase analysis: it clears and re-columns a ListView, writes filter
' descriptions into header labels, and assembles one SQL query over tran2 from the ReportFilters
' entries. It then fills one row per matching line, drives a progress bar and adds quantity, price
' and amount into the Throw_Total_Footer entries. Index positions in that footer array follow the
' list's column positions. The shared AppGlobals.reportAbort flag stops the loop, and the
' RefreshReport and ReportReload pair decides whether a call rebuilds or only ends the current
' load.
Imports ADODB

Partial Public Class MixReport

    Sub loadItemPurchaseTrans(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
           ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label _
           , ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
           ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Const Single_Financial_Year As String = CompanyDateTypeAD
        Dim tmpcnt As Long
        ' When refresh is ticked and a load has already marked ReportReload, the call only sets
        ' the shared abort flags, hides the bar and returns without rebuilding. Otherwise
        ' ReportReload is set so the next such call takes this path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Purchase Analysis"
        Dim mainGroups As String = ""
        ' The group list is resolved once here and spliced into the account clause further down.
        If ReportFilters(1) = "GROUP" Then
            mainGroups = getGroupList(ReportFilters(2), False)
        End If
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearLabelText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim _vchdatetimecondition As String = ""
        ' The date clause and the date display in the loop must choose the same branch, since both
        ' test the company date type against CompanyDateTypeAD.
        If AppGlobals.Comp_CompanyDateType = Single_Financial_Year Then
            _vchdatetimecondition = getVoucherDateTimeCondition(ReportFilters(7), ReportFilters(8))
        Else
            _vchdatetimecondition = getVoucherDateCondition(ReportFilters(7), ReportFilters(8))
        End If
        Dim rspurchase As New Recordset
        MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 510, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
        ' Price needs both flags 11 and 12 set to Y, while Amount needs only flag 11. So Amount
        ' lands in column 5 or 6, and the loop's rctr counter follows the same rule.
        If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
        End If
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after the final set of columns exists, under the key ItemPurchaseTrans.
        getColumnSettings("ItemPurchaseTrans", MastList)
        Dim mItemArr(10) As String
        ClearLabelText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
        If ReportFilters(1) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(3)
        ElseIf ReportFilters(1) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(2)
        ElseIf ReportFilters(1) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        ElseIf ReportFilters(1) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected "
        ElseIf ReportFilters(1) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(3)
        End If
        If ReportFilters(4) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
        ElseIf ReportFilters(4) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
        ElseIf ReportFilters(4) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(4) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If
        ' Equal from and to filters give a single-period caption instead of a range.
        If ReportFilters(7) = ReportFilters(8) Then
            Lbl_Header5.Text = "Report as Shown of : " & ReportFilters(7) & " Month "
        Else
            Lbl_Header5.Text = "From : " & ReportFilters(7) & " To : " & ReportFilters(8)
        End If
        ' Quantity and unit depend on filter 10: Main reads v145 with the unit from the line's v4,
        ' Alternate reads v146 with the item master's v4, and Sub reads v147 with the item
        ' master's v8. Any other value selects no qty or unit column.
        Dim mqrys As String = " select vchcode ,vchno,dated ,mastercode1 , (v151) as amt ,vchtype,seriescode "
        If ReportFilters(10) = "Main" Then
            mqrys = mqrys & " ,(v145) as qty,(select name from master1 where code in (tran2.v4)) as unit "
        ElseIf ReportFilters(10) = "Alternate" Then
            mqrys = mqrys & " ,(v146) as qty, (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as unit"
        ElseIf ReportFilters(10) = "Sub" Then
            mqrys = mqrys & " ,(v147) as qty, (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as unit"
        End If
        ' Filter 9 is spliced in as the column name read from the party master row whose code
        ' equals tran2.v80.
        mqrys = mqrys & " ,(select  " & ReportFilters(9) & "  from master1 where code = tran2.v80) as partyname "
        mqrys = mqrys & " from tran2  "

        mqrys = mqrys & " where vchtype in (2,10) and trantype=1 and " & _vchdatetimecondition & " "
        ' The item is matched on name or alias, with single quotes doubled so the value stays
        ' inside the SQL string literal.
        mqrys = mqrys & "  and mastercode1 in (select code from master1 where mastertype=6 and (name='" & Replace(ReportFilters(0), "'", "''") & "' or alias='" & Replace(ReportFilters(0), "'", "''") & "')) "

        If ReportFilters(1) = "ONE" Then
            mqrys = mqrys & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(3), "'", "''") & "' or alias='" & Replace(ReportFilters(3), "'", "''") & "')) and vchtype in(2,10)  )  "
        ElseIf ReportFilters(1) = "GROUP" Then    'group 
            ' The trailing -1 closes the group list, so an empty mainGroups still yields the valid
            ' clause in ( -1 ).
            mqrys = mqrys & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & mainGroups & " -1 ) )) "
        ElseIf ReportFilters(1) = "SELECTED" Then
            ' SELECTED depends on AppGlobals.TempSelectedAccount already holding a comma-separated
            ' code list. ALL adds no account clause.
            mqrys = mqrys & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & " )) "
        ElseIf ReportFilters(1) = "CATEGORY" Then  'category
            mqrys = mqrys & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & _
                 masterService.MasterName2Code(ReportFilters(3), 101, 0) & ")) "
        End If
        If ReportFilters(4) = "ONE" Then
            mqrys = mqrys & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(6), "'", "''") & "' or alias='" & Replace(ReportFilters(6), "'", "''") & "') ) "
        ElseIf ReportFilters(4) = "GROUP" Then    'group 
            ' The same trailing -1 pattern is used here for the MC group list.
            mqrys = mqrys & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & _getGroupList(ReportFilters(5)) & "-1 )) "
        ElseIf ReportFilters(4) = "ALL" Then  'ALL
            mqrys = mqrys & ""
        ElseIf ReportFilters(4) = "SELECTED" Then
            mqrys = mqrys & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        ' Rows arrive ordered by date, then voucher number, then voucher code, which fixes the
        ' list order.
        mqrys = mqrys & " order by dated,vchno,vchcode "

        mqrys = mqrys & " "

        rspurchase = QueryExecutor.RunSqlQueryReturn(mqrys, 1)
        Dim totaRecord As String = ""
        Dim rctr As Object = 0
        tmpcnt = 1
        While rspurchase.EOF = False
            If AppGlobals.reportAbort Then
                Exit While
            End If
            ' The bar shows the share of rows read so far, for example 50 of 200 records gives 25.
            PrgressBar.Value = CInt((tmpcnt / rspurchase.RecordCount) * 100)
            tmpcnt = tmpcnt + 1
            ' Slots 0 to 9 are blanked so that a value from the previous row cannot leak into a
            ' column this row leaves empty.
            mItemArr(0) = ""
            mItemArr(1) = ""
            mItemArr(2) = ""
            mItemArr(3) = ""
            mItemArr(4) = ""
            mItemArr(5) = ""
            mItemArr(6) = ""
            mItemArr(7) = ""
            mItemArr(8) = ""
            mItemArr(9) = ""
            If AppGlobals.Comp_CompanyDateType = Single_Financial_Year Then
                mItemArr(0) = ConvertFromYYYYMMDD(CDate(rspurchase.Fields("dated").Value))
            Else
                mItemArr(0) = Format(rspurchase.Fields("dated").Value, "dd/MM/yyyy")
            End If
            If Not IsDBNull(rspurchase.Fields("partyname").Value) Then
                mItemArr(1) = rspurchase.Fields("partyname").Value
            End If
            mItemArr(2) = Trim(rspurchase.Fields("vchno").Value)
            If Not IsDBNull(rspurchase.Fields("qty").Value) Then
                mItemArr(3) = ReturnHigherDecimalPlace(rspurchase.Fields("qty").Value, 2)
                ' A blank footer entry is seeded with 0 so that CDbl can parse it before adding.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = ReturnHigherDecimalPlace(CDbl(Throw_Total_Footer(3)) + rspurchase.Fields("qty").Value, 2)
            End If

            mItemArr(4) = rspurchase.Fields("unit").Value
            ' rctr starts at column 5 and moves right only past columns that exist, so array slots
            ' and footer slots stay aligned with the headers.
            rctr = 5
            If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                ' The rate is amt divided by qty. For example, 1000 over 4 gives 250. Null values
                ' or a zero quantity show 0 instead and add nothing to the footer.
                If (Not IsDBNull(rspurchase.Fields("amt").Value) And Not IsDBNull(rspurchase.Fields("qty").Value)) AndAlso rspurchase.Fields("qty").Value <> 0 Then
                    Dim mrate As Object = ReturnHigherDecimalPlace(rspurchase.Fields("amt").Value / rspurchase.Fields("qty").Value, 2)
                    mItemArr(rctr) = ReturnHigherDecimalPlace(CDbl(mrate), InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(rctr))) = 0 Then
                        Throw_Total_Footer(rctr) = 0
                    End If
                    ' The price footer adds up the per-row rates.
                    Throw_Total_Footer(rctr) = ReturnHigherDecimalPlace(CDbl(Throw_Total_Footer(rctr)) + CDbl(mrate), 2)
                    rctr = rctr + 1
                Else
                    mItemArr(rctr) = ReturnHigherDecimalPlace(0, 2)
                    rctr = rctr + 1
                End If
            End If
            If ReportFilters(11) = "Y" Then
                If Not IsDBNull(rspurchase.Fields("amt").Value) Then
                    ' The amount shows CurrencyDecimalPlace places, but its running total is kept
                    ' to 2 places.
                    mItemArr(rctr) = ReturnHigherDecimalPlace(rspurchase.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(rctr))) = 0 Then
                        Throw_Total_Footer(rctr) = 0
                    End If
                    Throw_Total_Footer(rctr) = ReturnHigherDecimalPlace(CDbl(Throw_Total_Footer(rctr)) + rspurchase.Fields("amt").Value, 2)
                End If
            End If
            Dim lvi As New ListViewItem(mItemArr)
            ' The tag packs voucher code, series code and voucher type as
            ' "vchcode;seriescode;vchtype;" for code that reads the selected item.
            lvi.Tag = rspurchase.Fields("vchcode").Value & ";" & rspurchase.Fields("seriescode").Value & ";" & rspurchase.Fields("vchtype").Value & ";"
            MastList.Items.Add(lvi)
            rspurchase.MoveNext()
        End While
        ' After the loop, whether it finished or was stopped, the same flags as the early-exit
        ' path are set and the bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
