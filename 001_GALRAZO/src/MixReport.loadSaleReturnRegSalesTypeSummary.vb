' Builds a sales-return register in a ListView for one sales type and one combined GST rate over a
' date range, with one row per voucher, and keeps running column totals in the footer array. Each
' call either stops a report or loads it. When the refresh box is checked and a load has already
' happened, it only raises the abort flag and hides the progress bar. Otherwise it sets up headers
' and columns, runs one grouped query through QueryExecutor, and fills rows while updating
' progress and totals. Every row checks AppGlobals.reportAbort, so the loop can be cut short.
Imports ADODB
Imports GALRAZO.GlobVars
Imports System.Data.SQLite
Imports System.Globalization
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the sales-type name, 1 the combined tax rate, 2 and
    ''' 3 the start and end dates. Throw_Total_Footer entries 3 to 8 collect column totals, and
    ''' ReportReload carries the loaded state between calls.
    ''' </summary>
    Public Sub loadSaleReturnRegSalesTypeSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView,
                                                ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label,
                                                ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label,
                                                ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label,
                                                ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim SalesTypeMasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim tmpcnt As Long


        ' The Else branch sets ReportReload to True, so a later call with the box checked takes
        ' this branch and only flags an abort instead of reloading.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Sales Return Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call setHeadFootnew(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Account ", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt ", 110, HorizontalAlignment.Right)

            ' Only the header text changes with Comp_UTState; the column is filled from sgstamt1
            ' either way.
            If AppGlobals.Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt ", 110, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt ", 110, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Other Amt ", 110, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The array has eleven slots, 0 to 10, but only slots 0 to 8 line up with the nine
            ' columns added above.
            Dim Row(10) As String

            Dim TableName As String
            TableName = "SaleReturnRegSalesTypeSummary"
            Call setColoumnWidthFromDB(TableName, MastList)
            Dim MastRow As ListViewItem
            Dim GeneralQuery As String
            Dim GeneralReader As ADODB.Recordset
            Dim Slcode As Long

            ' Tax and actual amounts are summed per voucher by the group by below. The bill amount
            ' comes from the tran1 row with the same vchcode, and the party name is looked up in
            ' master1.
            GeneralQuery = "select dated , seriescode,vchno,vchcode,vchtype ,(select amount from tran1 as t where t.vchcode=gstsummary.vchcode) as billamt,partycode,sum(actualamt) as actualamt1,sum(igstamt) as igstamt1,sum(cgstamt) as cgstamt1,sum(sgstamt) as sgstamt1,sum(taxamt) as taxamt1,"
            GeneralQuery = GeneralQuery & "(select name from master1 where code=gstsummary.partycode ) as partyname,"
            GeneralQuery = GeneralQuery & "(select sum(v3) from tran2 where vchcode=gstsummary.vchcode and trantype=2) as otheramt"
            ' Only vchtype 3 rows are kept, minus vouchers listed in tran1 with adjrectype 25 or 8
            ' and vchtype 2 or 9. The rate test matches the sum of the three percentages, so 9+9+0
            ' and 0+0+18 both pass a filter of "18". InvariantCulture keeps a dot as the decimal
            ' separator in the SQL. Both date bounds are inclusive.
            GeneralQuery = GeneralQuery & " from gstsummary where vchtype=3  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and stptcode= " & SalesTypeMasterService.MasterName2Code(ReportFilters(0), 13, Slcode) & " and (igstper+cgstper+sgstper)=" & Val(ReportFilters(1)).ToString(CultureInfo.InvariantCulture) & " and dated >= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " and  dated <= " & FormatDate(CDate(ReportFilters(3)), 0, False) & " "

            GeneralQuery = GeneralQuery & "  group by vchcode,dated,seriescode,vchno,vchtype,partycode"

            GeneralReader = New ADODB.Recordset
            GeneralReader = QueryExecutor.RunSqlQueryReturn(GeneralQuery, 1)

            Lbl_Header2.Text = "Sales Return Type :  " & ReportFilters(0)

            If AppGlobals.Comp_CompanyDateType = SITE_WEB Then
                Lbl_Header3.Text = "Date From : " & ShowDateInSelectedSiteFormat(CDate(ReportFilters(2))) & " To : " & ShowDateInSelectedSiteFormat(CDate(ReportFilters(3)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            tmpcnt = 1

            ' A raised abort flag ends the loop before the current row is added, and the rows
            ' already loaded stay in the list.
            Do While GeneralReader.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' tmpcnt starts at 1, so the value reaches 100 on the last row. For example, the
                ' 3rd of 12 records gives 3/12*100 = 25.
                PrgressBar.Value = ((tmpcnt) / GeneralReader.RecordCount()) * 100
                tmpcnt = tmpcnt + 1

                ' The slots are cleared so a later row never shows values left over from an
                ' earlier one.
                Row(0) = ""
                Row(1) = ""
                Row(2) = ""
                Row(3) = ""
                Row(4) = ""
                Row(5) = ""
                Row(6) = ""
                Row(7) = ""
                Row(8) = ""
                Row(9) = ""
                Row(10) = ""

                If AppGlobals.Comp_CompanyDateType = SITE_WEB Then
                    Row(0) = ShowDateInSelectedSiteFormat(CDate(GeneralReader!dated.Value))
                Else
                    Row(0) = Format((GeneralReader!dated.Value), "dd-MM-yyyy")
                End If
                Row(1) = Trim(GeneralReader!vchno.Value)
                Row(2) = GeneralReader!partyname.Value
                Row(3) = CheckNumDBVal(GeneralReader!billamt.Value, 2)

                ' An empty total slot is seeded with "0" so CDbl has a number to parse when the
                ' first row is added.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = CStr(0)

                Throw_Total_Footer(3) = CheckNumDBVal(CDbl(Throw_Total_Footer(3)) + CDbl(GeneralReader!billamt.Value), 2)

                ' The "Sale Return Amt" column shows the summed taxamt of the voucher.
                Row(4) = CheckNumDBVal(GeneralReader!taxamt1.Value, 2)

                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = CStr(0)

                Throw_Total_Footer(4) = CheckNumDBVal(CDbl(Throw_Total_Footer(4)) + CDbl(GeneralReader!taxamt1.Value), 2)

                Row(5) = CheckNumDBVal(GeneralReader!igstamt1.Value, 2)

                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = CStr(0)

                Throw_Total_Footer(5) = CheckNumDBVal(CDbl(Throw_Total_Footer(5)) + CDbl(GeneralReader!igstamt1.Value), 2)

                Row(6) = CheckNumDBVal(GeneralReader!cgstamt1.Value, 2)

                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = CStr(0)

                Throw_Total_Footer(6) = CheckNumDBVal(CDbl(Throw_Total_Footer(6)) + CDbl(GeneralReader!cgstamt1.Value), 2)

                Row(7) = CheckNumDBVal(GeneralReader!sgstamt1.Value, 2)

                If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = CStr(0)

                Throw_Total_Footer(7) = CheckNumDBVal(CDbl(Throw_Total_Footer(7)) + CDbl(GeneralReader!sgstamt1.Value), 2)

                ' Other Amt is whatever the bill amount holds beyond the summed taxamt and the
                ' three tax columns. For example, bill 1180 with taxamt 1000, IGST 180, CGST 0 and
                ' SGST 0 gives 0.
                Row(8) = CheckNumDBVal(GeneralReader!billamt.Value - (GeneralReader!taxamt1.Value + GeneralReader!igstamt1.Value + GeneralReader!cgstamt1.Value + GeneralReader!sgstamt1.Value), 2)

                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = CStr(0)

                Throw_Total_Footer(8) = CheckNumDBVal(CDbl(Throw_Total_Footer(8)) + CDbl((GeneralReader!billamt.Value) - (GeneralReader!taxamt1.Value + GeneralReader!igstamt1.Value + GeneralReader!cgstamt1.Value + GeneralReader!sgstamt1.Value)), 2)

                MastRow = New ListViewItem(Row)
                ' The Tag keeps "vchcode;seriescode;", with a trailing semicolon, so the voucher
                ' behind a row can be identified later.
                MastRow.Tag = GeneralReader!Vchcode.Value & ";" & GeneralReader!SeriesCode.Value & ";"
                MastList.Items.Add(MastRow)
                GeneralReader.MoveNext()

            Loop
            ' The recordset is closed after a normal finish and after an abort exit alike.
            GeneralReader.Close()
        End If

        ' Both branches end here and set the abort flag, so any load still looping stops at its
        ' next row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
