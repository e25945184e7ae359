' Builds a purchase analysis of item transaction lines into a ListView, or, when refresh is
' checked and a load has already been marked, only signals that load to stop. Filters are read by
' position from ReportFilters: 0 account, 1 item, 2 and 3 MC flag and name, 4 and 5 date range, 6
' voucher kind, 7 GST flag and 10 price flag. Rows come from one SQL query built from those
' filters, and running column totals are kept as formatted strings in Throw_Total_Footer at the
' same index as each column. The tmpentercnt and reportAbort flags are shared with other code: the
' row loop stops when reportAbort is True, and both paths end by setting both flags True and
' hiding the progress bar.
Partial Public Class MixReport


    Sub loadOnClickPurchaseAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Master1 As GALRAZO.MasterService = AppGlobals.MasterData
        Dim i As Long

        ' With refresh checked and ReportReload already True, nothing is rebuilt; setting
        ' reportAbort makes a row loop that is still running exit at its next row.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks a load as started, so a later call with refresh checked takes the abort branch
            ' above.
            ReportReload = True

            LableHading.Text = "Transaction Purchase Analysis"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            EmptyLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(1)
            If Comp_CompanyDateType = CompanyDatetype_BS Then
                Lbl_Header5.Text = "Date From : " & Bikram_Sambhat(CDate(ReportFilters.Item(4))) & " To : " & Bikram_Sambhat(CDate(ReportFilters.Item(5)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
            End If
            If ReportFilters.Item(2) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters.Item(3)
            End If

            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("VchType", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
            ' Optional columns shift the GST column: with both flags "Y" it is column 7, with only
            ' the GST flag it is column 5, matching how j advances in the loop.
            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Price", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("GST Amount", 120, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim ListItems(14) As String
            Call Trace("OnClickPurchaseAnalysis", MastList)
            Dim LvI As ListViewItem

            Dim Sql As String
            ' The Gst subquery adds the IGST, CGST and SGST amounts from gstsummary for the same
            ' item, voucher, series and type, and yields null when no summary row exists.
            Sql = "select SeriesCode,Dated,Vchcode,vchtype,vchno,Mastercode1,v145,v3,"
            Sql = Sql & " (select name from master1 where code=tran2.v7) as unit "
            Sql = Sql & " ,( select sum(igstamt + cgstamt + sgstamt) FROM gstsummary WHERE itemcode = tran2.mastercode1 and vchcode = tran2.vchcode and SeriesCode = tran2.SeriesCode and vchtype = tran2.vchtype ) as  Gst "
            ' Vouchers whose tran1 header has adjrectype 25 or 8 and vchtype 2 or 9 are excluded;
            ' MasterName2Code supplies the item code list placed inside IN(...).
            Sql = Sql & " from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1 in (" & Master1.MasterName2Code(CStr(ReportFilters.Item(1)), 6, 0) & ") "

            ' Filter 6 picks voucher type 2, 10, or both for the combined and "Nett Purchase"
            ' choices, and the subquery keeps vouchers whose tran1 v1 is in the account's codes
            ' and whose date is in range; any other text adds no type or account restriction.
            If ReportFilters.Item(6) = "Purchase Only" Then
                Sql = Sql & " and vchtype in (2) and Vchcode in (select vchcode from tran1 where vchtype in (2) and v1 in (" & Master1.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ") and dated >= " & Date2StrQ(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & Date2StrQ(CDate(ReportFilters.Item(5)), 0, False) & ") "
            ElseIf ReportFilters.Item(6) = "Purchase Return Only" Then
                Sql = Sql & " and vchtype in (10) and Vchcode in (select vchcode from tran1 where vchtype in (10) and v1 in (" & Master1.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ") and dated >= " & Date2StrQ(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & Date2StrQ(CDate(ReportFilters.Item(5)), 0, False) & ") "
            ElseIf ReportFilters.Item(6) = "Purchase And Purchase Return" Or ReportFilters.Item(6) = "Nett Purchase" Then
                Sql = Sql & " and vchtype in (2,10)  and Vchcode in (select vchcode from tran1 where vchtype in (2,10) and v1 in (" & Master1.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ")and dated >= " & Date2StrQ(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & Date2StrQ(CDate(ReportFilters.Item(5)), 0, False) & ")"
            End If

            If ReportFilters.Item(2) = "Y" Then
                Sql = Sql & " and mastercode2 in (" & Master1.MasterName2Code(CStr(ReportFilters.Item(3)), 11, 0) & ")"
            End If

            Sql = Sql & " and dated >= " & Date2StrQ(CDate(ReportFilters.Item(4)), 0, False) & "  and dated <= " & Date2StrQ(CDate(ReportFilters.Item(5)), 0, False) & ""
            ' Sorting by date, voucher number and vchcode keeps each voucher's lines together,
            ' which the blanking of repeated voucher columns in the loop depends on.
            Sql = Sql & " order by Dated,vchno,vchcode,srno"
            Dim rs_main As New ADODB.Recordset
            rs_main = QueryExecutor.RunSqlQueryReturn(Sql, 1)
            ' Starting value compared against the first row's Vchcode, so the first row normally
            ' shows its date, number and type.
            Dim tmp_vchcode_Total As Double = 999999999999999.0

            i = 1
            Do While rs_main.EOF = False
                If reportAbort = True Then
                    Exit Do
                End If
                ' Percent of rows read; for row 25 of 200 the value 12.5 is rounded on assignment
                ' to the integer Value, giving 12.
                PrgressBar.Value = (i / rs_main.RecordCount) * 100
                i = i + 1

                ListItems(0) = ""
                ListItems(1) = ""

                ListItems(2) = ""
                ListItems(3) = ""
                ListItems(4) = ""
                ListItems(5) = ""
                ListItems(6) = ""

                ListItems(7) = ""
                ListItems(8) = ""
                ListItems(9) = ""

                ' Only the first line of each voucher shows date, number and type; later lines
                ' with the same Vchcode leave those cells blank.
                If tmp_vchcode_Total <> rs_main.Fields.Item("Vchcode").Value Then
                    If Comp_CompanyDateType = CompanyDatetype_BS Then
                        ListItems(0) = Bikram_Sambhat(CDate(rs_main.Fields.Item("dated").Value))
                    Else

                        ListItems(0) = Format(rs_main.Fields.Item("dated").Value, "dd-MM-yyyy")
                    End If
                    ListItems(1) = Trim(rs_main.Fields.Item("vchno").Value)
                    ListItems(2) = Master1.Vchtype2ShortName(CLng(rs_main.Fields.Item("vchtype").Value))
                Else
                    ListItems(0) = ""
                    ListItems(1) = ""
                    ListItems(2) = ""
                End If
                ' Saved after the comparison so the next row is checked against this one.
                tmp_vchcode_Total = CDbl(rs_main.Fields.Item("Vchcode").Value)
                ListItems(3) = FormatDecimals(CDbl(rs_main.Fields.Item("v145").Value), 2)
                ' Empty footer strings are seeded with 0 so CDbl can add to them; index 3 totals
                ' quantity, rounded to two decimals after every row.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = FormatDecimals(CDbl(Throw_Total_Footer(3)) + CDbl(rs_main.Fields.Item("v145").Value), 2)

                ListItems(4) = If(IsDBNull(rs_main.Fields.Item("unit").Value), "", CStr(rs_main.Fields.Item("unit").Value))

                ' j is the next free column index, so Price, Amount and GST stay contiguous
                ' whichever flags are set.
                Dim j As Integer = 5
                If ReportFilters.Item(10) = "Y" Then
                    Dim Price As Double
                    ' Price is amount v3 divided by quantity v145, e.g. 500 / 4 = 125.00; a zero
                    ' quantity gives 0 instead of a division. Its footer adds up unit prices row
                    ' by row.
                    If rs_main.Fields.Item("v145").Value <> 0 Then
                        Price = rs_main.Fields.Item("v3").Value / rs_main.Fields.Item("v145").Value
                    Else
                        Price = 0
                    End If
                    ListItems(j) = FormatDecimals(Price, 2)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + Price, 2)

                    j = j + 1
                    ListItems(j) = FormatDecimals(CDbl(rs_main.Fields.Item("v3").Value), 2)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + CDbl(rs_main.Fields.Item("v3").Value), 2)
                    j = j + 1
                End If
                If ReportFilters.Item(7) = "Y" Then
                    ' A null Gst, meaning no gstsummary rows, is shown and totalled as 0.
                    Dim Gst As Double = If(IsDBNull(rs_main.Fields.Item("Gst").Value), 0, CDbl(rs_main.Fields.Item("Gst").Value))
                    ListItems(j) = FormatDecimals(Gst, 2)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatDecimals(CDbl(Throw_Total_Footer(j)) + Gst, 2)
                End If
                LvI = New ListViewItem(ListItems)
                ' Tag packs vchcode, seriescode and vchtype separated by semicolons with a
                ' trailing one, e.g. vchcode 1021, series 3, type 2 gives "1021;3;2;".
                LvI.Tag = rs_main.Fields.Item("vchcode").Value & ";" & rs_main.Fields.Item("seriescode").Value & ";" & rs_main.Fields.Item("vchtype").Value & ";"
                MastList.Items.Add(LvI)
                rs_main.MoveNext()
            Loop
            ' Also reached when the loop was left early through reportAbort.
            rs_main.Close()
        End If
        ' Runs on both branches, so reportAbort stays True after every call and stops any loop
        ' that is still reading rows.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
