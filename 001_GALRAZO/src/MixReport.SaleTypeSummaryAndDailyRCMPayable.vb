' Builds a GST sales register for one sales type and one combined tax rate over a date range, and
' sets up a daily RCM payable report. Both methods take the report screen's heading, labels,
' progress bar, list view and filters by reference, and both set the shared class flags
' tmpentercnt and reportAbort. The sales method assembles a SQL string over gstsummary and runs it
' through QueryExecutor. It then walks the recordset, writing one list row per voucher and adding
' each amount column into the matching Throw_Total_Footer slot, which is kept as a string. The RCM
' method only sets its heading and the reload flag.
Imports System.Data.OleDb
Imports System.Data.SQLite

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: (0) sales type name, (1) combined tax percentage, (2)
    ''' start date, (3) end date. A missing or non-date entry at (2) or (3) makes CDate throw.
    ''' </summary>
    Sub loadSaleRegSalesTypeSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim progresscreater As Long

        ' After one load, ReportReload stays True, so a later call with the refresh box checked
        ' rebuilds nothing and only hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Sales Register"
            MastList.Items.Clear()
            MastList.Columns.Clear() : MastList.Refresh()

            Erase_Headers_Footers(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim extracond As String = ""

            ' Branch filtering applies only when a branch is chosen; "ONE" and "GROUP" differ only
            ' in the flag passed to _getstringvalform, and any other group value adds no
            ' condition.
            If ReportBranchName <> "ALL" Then
                If ReportBranchGroup = "ONE" Then
                    extracond = extracond & " and seriescode in (" & _getstringvalform(ReportBranchName, False) & " ) "
                ElseIf ReportBranchGroup = "GROUP" Then
                    extracond = extracond & " and seriescode in (" & _getstringvalform(ReportBranchName, True) & " ) "
                End If
            End If

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Account ", 250, HorizontalAlignment.Left)

            MastList.Columns.Add("Total Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt ", 110, HorizontalAlignment.Right)
            ' Only the header text changes here; the column is filled from sgstamt1 in both cases.
            If Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt ", 110, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt ", 110, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Other Amt ", 110, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim BillAmt, TaxAmt, IgstAmt, CgstAmt, SgstAmt, OtherAmt As Double
            ' Eleven slots exist but nine columns are filled; slots 9 and 10 stay empty strings.
            Dim result(10) As String
            Assign_MasterReport_Header("SaleRegSalesTypeSummary", MastList)
            Dim itmx As ListViewItem

            'Account----
            Dim str As String = "select dated , seriescode,vchno,vchcode,vchtype ,(select amount from tran1 as t where t.vchcode=gstsummary.vchcode) as billamt,partycode,sum(actualamt) as actualamt1," & _
                        "sum(igstamt) as igstamt1,sum(cgstamt) as cgstamt1,sum(sgstamt) as sgstamt1,sum(taxamt) as taxamt1,"
            str = str & "(select name from master1 where code=gstsummary.partycode ) as partyname,"
            str = str & "(select sum(v3) from tran2 where vchcode=gstsummary.vchcode and trantype=2) as otheramt"

            Dim TRSaleReg As New ADODB.Recordset
            ' Only vchtype 9 rows are read, and a voucher is dropped if tran1 holds any row for it
            ' with adjrectype 25 or 8 and vchtype 2 or 9. The rate filter matches the sum of the
            ' three percentages, so 18 matches both 9+9 and an 18 IGST line.
            str = str & " from gstsummary where vchtype=9 " & _
                                   " and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and stptcode= " & _
                                   MasterData.MasterName2Code(CStr(ReportFilters(0)), 13, 0) & " and (igstper+cgstper+sgstper)=" & Conversion.Str(Val(ReportFilters(1))) & _
                                   " and dated >= " & _sqldate(CDate(ReportFilters(2)), 0, False) & " and  dated <= " & _sqldate(CDate(ReportFilters(3)), 0, False) & _
                                   " " & extracond
            ' Grouping by vchcode collapses a voucher's several gstsummary lines into one row with
            ' summed amounts, while billamt comes from that voucher's single tran1 row.
            str = str & "  group by vchcode,dated,seriescode,vchno,vchtype,partycode"

            TRSaleReg = QueryExecutor.RunSqlQueryReturn(str, 1)

            ' Headers are written after the query runs, so a failing query leaves the old header
            ' texts erased but not replaced.
            Lbl_Header2.Text = "Sales Type :  " & ReportFilters(0)
            If Comp_CompanyDateType = compDT_Financial Then
                Lbl_Header3.Text = "Date From : " & _date(CDate(ReportFilters(2))) & " To : " & _date(CDate(ReportFilters(3)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            ' Progress is row number over RecordCount times 100; the 3rd of 12 rows gives 25.
            ' Starting at 1 makes the last row reach exactly 100.
            progresscreater = 1
            While Not TRSaleReg.EOF
                ' A True reportAbort stops the loop at once, leaving the rows and totals gathered
                ' so far.
                If reportAbort = True Then Exit While
                PrgressBar.Value = (progresscreater / TRSaleReg.RecordCount) * 100
                progresscreater += 1

                ' Every slot and amount is reset per row so a value from the previous voucher
                ' cannot carry over.
                result(0) = "" : result(1) = "" : result(2) = "" : result(3) = "" : result(4) = "" : result(5) = ""
                result(6) = "" : result(7) = "" : result(8) = "" : result(9) = "" : result(10) = ""

                BillAmt = 0 : TaxAmt = 0 : IgstAmt = 0 : CgstAmt = 0 : SgstAmt = 0 : OtherAmt = 0

                If Comp_CompanyDateType = compDT_Financial Then
                    result(0) = _date(CDate(TRSaleReg.Fields("dated").Value))
                Else
                    result(0) = Format(TRSaleReg.Fields("dated").Value, "dd-MM-yyyy")
                End If

                result(1) = Trim(TRSaleReg.Fields("vchno").Value)
                result(2) = TRSaleReg.Fields("partyname").Value

                ' Each amount is shown and totalled as its absolute value: a billamt of -150.256
                ' displays 150.26 and adds 150.256 to the footer before rounding. A zero takes the
                ' else branch and gives 0 either way.
                If TRSaleReg.Fields("billamt").Value > 0 Then
                    result(3) = _round(TRSaleReg.Fields("billamt").Value, 2)
                    ' A blank footer slot is set to 0 first so the string plus number addition
                    ' below has a number to start from.
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = _round(Throw_Total_Footer(3) + CDbl(TRSaleReg.Fields("billamt").Value), 2)
                    BillAmt = TRSaleReg.Fields("billamt").Value
                Else
                    result(3) = _round(TRSaleReg.Fields("billamt").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = _round(Throw_Total_Footer(3) + CDbl(TRSaleReg.Fields("billamt").Value * -1), 2)
                    BillAmt = TRSaleReg.Fields("billamt").Value * -1
                End If

                ' The summed taxamt1 field fills the "Sale Amt" column, slot 4.
                If TRSaleReg.Fields("taxamt1").Value > 0 Then
                    result(4) = _round(TRSaleReg.Fields("taxamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = _round(Throw_Total_Footer(4) + CDbl(TRSaleReg.Fields("taxamt1").Value), 2)
                    TaxAmt = TRSaleReg.Fields("taxamt1").Value
                Else
                    result(4) = _round(TRSaleReg.Fields("taxamt1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = _round(Throw_Total_Footer(4) + CDbl(TRSaleReg.Fields("taxamt1").Value * -1), 2)
                    TaxAmt = TRSaleReg.Fields("taxamt1").Value * -1
                End If

                If TRSaleReg.Fields("igstamt1").Value > 0 Then
                    result(5) = _round(TRSaleReg.Fields("igstamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = _round(Throw_Total_Footer(5) + CDbl(TRSaleReg.Fields("igstamt1").Value), 2)
                    IgstAmt = TRSaleReg.Fields("igstamt1").Value
                Else
                    result(5) = _round(TRSaleReg.Fields("igstamt1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = _round(Throw_Total_Footer(5) + CDbl(TRSaleReg.Fields("igstamt1").Value * -1), 2)
                    IgstAmt = TRSaleReg.Fields("igstamt1").Value * -1
                End If

                If TRSaleReg.Fields("cgstamt1").Value > 0 Then
                    result(6) = _round(TRSaleReg.Fields("cgstamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = _round(Throw_Total_Footer(6) + CDbl(TRSaleReg.Fields("cgstamt1").Value), 2)
                    CgstAmt = TRSaleReg.Fields("cgstamt1").Value
                Else
                    result(6) = _round(TRSaleReg.Fields("cgstamt1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = _round(Throw_Total_Footer(6) + CDbl(TRSaleReg.Fields("cgstamt1").Value * -1), 2)
                    CgstAmt = TRSaleReg.Fields("cgstamt1").Value * -1
                End If


                If TRSaleReg.Fields("sgstamt1").Value > 0 Then
                    result(7) = _round(TRSaleReg.Fields("sgstamt1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = _round(Throw_Total_Footer(7) + CDbl(TRSaleReg.Fields("sgstamt1").Value), 2)
                    SgstAmt = TRSaleReg.Fields("sgstamt1").Value
                Else
                    result(7) = _round(TRSaleReg.Fields("sgstamt1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = _round(Throw_Total_Footer(7) + CDbl(TRSaleReg.Fields("sgstamt1").Value * -1), 2)
                    SgstAmt = TRSaleReg.Fields("sgstamt1").Value * -1
                End If

                ' Other amount is whatever the bill total exceeds the sale amount and the three
                ' taxes by; for 1180 - (1000 + 0 + 90 + 90) it is 0. Because every part was made
                ' positive, it can come out negative.
                OtherAmt = BillAmt - (TaxAmt + IgstAmt + CgstAmt + SgstAmt)

                result(8) = _round(OtherAmt, 2)
                If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                ' Unlike the columns above, this total adds OtherAmt with its sign kept.
                Throw_Total_Footer(8) = _round(Throw_Total_Footer(8) + OtherAmt, 2)


                itmx = New ListViewItem(result)
                ' The tag carries "vchcode;seriescode;" so code handling the list can find the
                ' voucher behind a row.
                itmx.Tag = TRSaleReg.Fields("Vchcode").Value & ";" & TRSaleReg.Fields("SeriesCode").Value & ";"
                MastList.Items.Add(itmx)
                TRSaleReg.MoveNext()

            End While
        End If

        ' Reached on both branches, so the flags are set and the progress bar hidden whether the
        ' report was rebuilt or skipped.
        tmpentercnt = True : reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Same parameter list as the sales summary so both can be called the same way; none of the
    ''' filters, labels or footer slots are read here.
    ''' </summary>
    Public Sub loadConsolidatedRCMPayable_DailyBasis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If
        ' Set before the checks below, so the next call with the refresh box checked exits at the
        ' first test.
        ReportReload = True

        LableHading.Text = "RCM Payable Daily Basis"
        ' With the refresh box checked, the method exits after the heading is set; otherwise it
        ' ends with the list unchanged and the progress bar left as it was.
        If RefreshReport.Checked = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If


    End Sub

End Class
