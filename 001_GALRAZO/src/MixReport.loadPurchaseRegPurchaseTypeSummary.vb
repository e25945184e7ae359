' Builds a purchase register summary in a ListView, with one row per purchase voucher for a chosen
' purchase type, combined GST rate and date range, optionally limited to one branch or a branch
' group. It runs a single query on gstsummary grouped per voucher, with subqueries for the bill
' amount and party name. Each row's amounts are shown as magnitudes, and running totals go into
' the shared footer array at indices 3 to 8. Whichever branch runs, the method ends by setting the
' global abort flags and hiding the progress bar.
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the purchase type name, 1 the combined tax rate, and
    ''' 2 and 3 the start and end dates. Throw_Total_Footer holds totals as strings, one slot per
    ''' column index, and ReportReload records whether the report has already been built.
    ''' </summary>
    Public Sub loadPurchaseRegPurchaseTypeSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim vcntr As Long

        ' When refresh is ticked and the report is already loaded, this call rebuilds nothing. It
        ' only raises the abort flags and hides the progress bar, and the shared lines at the end
        ' then run again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Purchase Register"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call formatLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim BranchCodes As String
            BranchCodes = ""

            ' "ALL" adds no branch filter. "ONE" and "GROUP" differ only in the flag passed to
            ' GroupToCode. Any other group value also leaves BranchCodes empty, so no branch
            ' filter is applied.
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    BranchCodes = BranchCodes & " and seriescode in (" & GroupToCode(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    BranchCodes = BranchCodes & " and seriescode in (" & GroupToCode(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If

            ' Column order matches the ListSel indices 0 to 8 filled in the loop, so adding or
            ' moving a column means shifting those indices and the footer slots too.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Account ", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxabale Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt ", 110, HorizontalAlignment.Right)
            ' Only the header text changes here. The column is still filled from sgstamt1 in both
            ' cases.
            If AppGlobals.Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt ", 110, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt ", 110, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Other Amt ", 110, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Declares indices 0 to 10, eleven elements in all. Only 0 to 8 get values, so the
            ' last two stay empty strings in every item.
            Dim ListSel(10) As String

            Call doReportFilters("PurchaseRegPurchaseTypeSummary", MastList)

            Dim SQlStr, SQlStrMain As String
            Dim MyRsTmp1 As ADODB.Recordset
            Dim lvItem As ListViewItem

            ' The bill amount comes from the tran1 row with the same vchcode, while the GST and
            ' taxable figures are summed across that voucher's gstsummary lines.
            SQlStrMain = "select dated , seriescode,vchno,vchcode,vchtype ,(select amount from tran1 as t where t.vchcode=gstsummary.vchcode) as billamt,partycode," & _
                       "sum(actualamt) as actualamt1,sum(igstamt) as igstamt1,sum(cgstamt) as cgstamt1,sum(sgstamt) as sgstamt1,sum(taxamt) as taxamt1,"

            SQlStrMain = SQlStrMain & "(select name from master1 where code=gstsummary.partycode ) as partyname,"

            SQlStrMain = SQlStrMain & "(select sum(v3) from tran2 where vchcode=gstsummary.vchcode and trantype=2) as otheramt"

            ' Excludes vouchers that tran1 marks with adjrectype 25 or 8 under vchtype 2 or 9. The
            ' rate filter compares the sum of the three percentages with Val of the filter,
            ' formatted with the invariant culture so the SQL always gets a dot as the decimal
            ' separator. Both date bounds are inclusive.
            SQlStr = " from gstsummary where vchtype=2 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and stptcode= " & MasterData.MasterName2Code(ReportFilters(0), 14, 0) & " and (igstper+cgstper+sgstper)=" & Val(ReportFilters(1)).ToString(Globalization.CultureInfo.InvariantCulture) & " and dated >= " & CDateToStringFor_SQLExpressXXX(CDate(ReportFilters(2)), 0, False) & " and  dated <= " & CDateToStringFor_SQLExpressXXX(CDate(ReportFilters(3)), 0, False) & " " & BranchCodes
            ' Grouping by vchcode with the other selected per-voucher columns yields one result
            ' row per voucher.
            SQlStr = SQlStr & "  group by vchcode,dated,seriescode,vchno,vchtype,partycode"
            MyRsTmp1 = New ADODB.Recordset
            MyRsTmp1 = QueryExecutor.RunSqlQueryReturn(SQlStrMain & SQlStr, 1)

            Lbl_Header2.Text = "Purchase Type :  " & ReportFilters(0)
            ' The header date uses the same format rule as the Date column in the loop below, so
            ' the two stay consistent.
            If AppGlobals.Comp_CompanyDateType = CompDateTypeBE Then
                Lbl_Header3.Text = "Date From : " & CDateToStringForDMY(ReportFilters(2)) & " To : " & CDateToStringForDMY(ReportFilters(3))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            vcntr = 1
            ' The abort flag is checked before each row. Once it is set, the rows already added
            ' stay in the list and the rest are skipped.
            While MyRsTmp1.EOF = False
                If AppGlobals.reportAbort = True Then Exit While
                ' vcntr starts at 1, so with 50 records the bar reads 2 after the first row and
                ' 100 after the last.
                PrgressBar.Value = (vcntr / MyRsTmp1.RecordCount) * 100
                vcntr = vcntr + 1

                ' Clears every slot so that nothing from the previous voucher carries over into
                ' this row.
                ListSel(0) = "" : ListSel(1) = "" : ListSel(2) = "" : ListSel(3) = "" : ListSel(4) = "" : ListSel(5) = "" : ListSel(6) = "" : ListSel(7) = "" : ListSel(8) = "" : ListSel(9) = "" : ListSel(10) = ""
                If AppGlobals.Comp_CompanyDateType = CompDateTypeBE Then
                    ListSel(0) = CDateToStringForDMY(MyRsTmp1.Fields("dated").Value)
                Else
                    ListSel(0) = Format(MyRsTmp1.Fields("dated").Value, "dd-MM-yyyy")
                End If

                ListSel(1) = Trim(MyRsTmp1.Fields("vchno").Value)
                ListSel(2) = MyRsTmp1.Fields("partyname").Value

                ' Negative values are shown and totalled as their magnitude. For example, a
                ' billamt of -500 displays 500 and adds 500 to the footer, and zero goes through
                ' the Else branch unchanged.
                If MyRsTmp1.Fields("billamt").Value > 0 Then
                    ListSel(3) = DoRoundForOutput(MyRsTmp1.Fields("billamt").Value, 2)
                    ' An empty footer slot is set to 0 first so that CDbl does not fail on a blank
                    ' string.
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = DoRoundForOutput(CDbl(Throw_Total_Footer(3)) + CDbl(MyRsTmp1.Fields("billamt").Value), 2)
                Else
                    ListSel(3) = DoRoundForOutput(MyRsTmp1.Fields("billamt").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = DoRoundForOutput(CDbl(Throw_Total_Footer(3)) + CDbl(MyRsTmp1.Fields("billamt").Value * (-1)), 2)
                End If

                If MyRsTmp1.Fields("taxamt1").Value > 0 Then
                    ListSel(4) = DoRoundForOutput(MyRsTmp1.Fields("taxamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = DoRoundForOutput(CDbl(Throw_Total_Footer(4)) + CDbl(MyRsTmp1.Fields("taxamt1").Value), 2)
                Else
                    ListSel(4) = DoRoundForOutput(MyRsTmp1.Fields("taxamt1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = DoRoundForOutput(CDbl(Throw_Total_Footer(4)) + CDbl(MyRsTmp1.Fields("taxamt1").Value * (-1)), 2)
                End If
                If MyRsTmp1.Fields("igstamt1").Value > 0 Then
                    ListSel(5) = DoRoundForOutput(MyRsTmp1.Fields("igstamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = DoRoundForOutput(CDbl(Throw_Total_Footer(5)) + CDbl(MyRsTmp1.Fields("igstamt1").Value), 2)
                Else
                    ListSel(5) = DoRoundForOutput(MyRsTmp1.Fields("igstamt1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = DoRoundForOutput(CDbl(Throw_Total_Footer(5)) + CDbl(MyRsTmp1.Fields("igstamt1").Value * (-1)), 2)
                End If

                If MyRsTmp1.Fields("cgstamt1").Value > 0 Then
                    ListSel(6) = DoRoundForOutput(MyRsTmp1.Fields("cgstamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = DoRoundForOutput(CDbl(Throw_Total_Footer(6)) + CDbl(MyRsTmp1.Fields("cgstamt1").Value), 2)
                Else
                    ListSel(6) = DoRoundForOutput(MyRsTmp1.Fields("cgstamt1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = DoRoundForOutput(CDbl(Throw_Total_Footer(6)) + CDbl(MyRsTmp1.Fields("cgstamt1").Value * (-1)), 2)
                End If

                If MyRsTmp1.Fields("sgstamt1").Value > 0 Then
                    ListSel(7) = DoRoundForOutput(MyRsTmp1.Fields("sgstamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = DoRoundForOutput(CDbl(Throw_Total_Footer(7)) + CDbl(MyRsTmp1.Fields("sgstamt1").Value), 2)
                Else
                    ListSel(7) = DoRoundForOutput(MyRsTmp1.Fields("sgstamt1").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = DoRoundForOutput(CDbl(Throw_Total_Footer(7)) + CDbl(MyRsTmp1.Fields("sgstamt1").Value * (-1)), 2)
                End If
                ' Other Amt uses the signed values rather than the magnitudes. For example, a bill
                ' of 1200 with taxable 1000 and IGST 180 gives 20, while a bill of 1180 gives 0.
                ListSel(8) = DoRoundForOutput(MyRsTmp1.Fields("billamt").Value - (MyRsTmp1.Fields("taxamt1").Value + MyRsTmp1.Fields("igstamt1").Value + MyRsTmp1.Fields("cgstamt1").Value + MyRsTmp1.Fields("sgstamt1").Value), 2)
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                ' This total adds the signed difference, so a negative Other amount lowers the
                ' footer sum, unlike the magnitude totals in slots 3 to 7.
                Throw_Total_Footer(8) = DoRoundForOutput(CDbl(Throw_Total_Footer(8)) + CDbl(MyRsTmp1.Fields("billamt").Value - (MyRsTmp1.Fields("taxamt1").Value + MyRsTmp1.Fields("igstamt1").Value + MyRsTmp1.Fields("cgstamt1").Value + MyRsTmp1.Fields("sgstamt1").Value)), 2)

                lvItem = New ListViewItem(ListSel)
                ' The tag packs the voucher code and series code as "vchcode;seriescode;", with a
                ' trailing semicolon, for whatever code later reads the selected row.
                lvItem.Tag = MyRsTmp1.Fields("Vchcode").Value & ";" & MyRsTmp1.Fields("SeriesCode").Value & ";"
                MastList.Items.Add(lvItem)
                MyRsTmp1.MoveNext()
            End While
            ' The recordset is closed only on the build path, since the refresh-abort path never
            ' opens one.
            MyRsTmp1.Close()
        End If
        ' Both paths end here, so the abort flag is left set and the progress bar hidden after
        ' every call, whether or not a report was built.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
