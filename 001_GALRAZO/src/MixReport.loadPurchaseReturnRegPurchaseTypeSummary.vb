' Builds a purchase-return register in the ListView with one row per voucher, taken from
' gstsummary records with vchtype 10. The rows are filtered by purchase type, combined GST rate
' and an inclusive date range read positionally from ReportFilters: 0 is the type name, 1 is the
' rate, 2 and 3 are the from and to dates. Each row shows bill, taxable, IGST, CGST, SGST/UTSGST
' and a derived other amount. Running column totals accumulate in Throw_Total_Footer at the same
' indices as the columns. ReportReload decides whether a call rebuilds the list or only stops and
' resets state.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Globalization


Partial Public Class MixReport
	
    Public Sub loadPurchaseReturnRegPurchaseTypeSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim rcnt As Long


        Dim strsql As String
        Dim SreachData As ADODB.Recordset
        Dim mlistitem As ListViewItem
        ' When the refresh box is checked and a report has already been loaded, the list is left
        ' as it is and only the stop flags and progress bar are updated.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building so that a later call with the refresh box checked takes the
            ' first branch instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Purchase Return Register"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Account ", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxabale Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST Amt ", 110, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt ", 110, HorizontalAlignment.Right)
            ' Only the header text changes with the company's UT state; the column is filled from
            ' sgstamt1 either way.
            If AppGlobals.Comp_UTState = True Then
                MastList.Columns.Add("UTSGST Amt ", 110, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST Amt ", 110, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Other Amt ", 110, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim mitem(10) As String
            ' Called after the default columns are added so the settings stored under this report
            ' key apply to columns that already exist.
            Call LoadListColumnSettings("PurchaseReturnRegPurchaseTypeSummary", MastList)
            '---------------------------------PurcaseReturn---------------------------"
            strsql = "select dated , seriescode,vchno,vchcode,vchtype ," & _
                "(select amount from tran1 as t where t.vchcode=gstsummary.vchcode) as billamt," & _
                "partycode,sum(actualamt) as actualamt1,sum(igstamt) as igstamt1,sum(cgstamt) as cgstamt1," & _
                "sum(sgstamt) as sgstamt1,sum(taxamt) as taxamt1,"

            ' The party name comes from master1 through partycode, and otheramt sums tran2.v3 for
            ' trantype 2 lines of the same voucher.
            strsql = strsql + "(select name from master1 where code=gstsummary.partycode ) as partyname,"
            strsql = strsql + "(select sum(v3) from tran2 where vchcode=gstsummary.vchcode and trantype=2) as otheramt"
            ' Vouchers that appear in tran1 with adjrectype 25 or 8 and vchtype 2 or 9 are
            ' excluded. The rate filter matches the sum of the three percentages, so "18" matches
            ' igstper 0, cgstper 9, sgstper 9. Invariant culture keeps a '.' decimal point in the
            ' SQL text.
            strsql = strsql + " from gstsummary where vchtype=10 and vchcode not in" & _
                  "(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))" & _
                  " and stptcode= " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 14, 0) & " and (igstper+cgstper+sgstper)=" & Val(ReportFilters(1)).ToString(CultureInfo.InvariantCulture) & " and dated >= " & ConvertDateTo_Server_Locale(CDate(ReportFilters(2)), 0, False) & " and  dated <= " & ConvertDateTo_Server_Locale(CDate(ReportFilters(3)), 0, False) & " "
            ' Grouping by voucher merges a voucher's several gstsummary lines into one row, with
            ' its amounts summed.
            strsql = strsql + "  group by vchcode,dated,seriescode,vchno,vchtype,partycode"
            SreachData = New ADODB.Recordset
            SreachData = QueryExecutor.RunSqlQueryReturn(strsql, 1)
            Lbl_Header2.Text = "Purchase Type :  " & ReportFilters(0)
            If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                Lbl_Header3.Text = "Date From : " & ToCompanyDateString(CDate(ReportFilters(2))) & " To : " & ToCompanyDateString(CDate(ReportFilters(3)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            rcnt = 1
            While SreachData.EOF = False
                ' Checked once per record so the loop can be stopped between rows; an abort leaves
                ' the rows added so far in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' rcnt starts at 1, so the last record reaches 100; with 4 records the bar shows
                ' 25, 50, 75 and 100.
                PrgressBar.Value = CInt(rcnt / SreachData.RecordCount * 100)
                rcnt = rcnt + 1
                mitem(0) = ""
                mitem(1) = ""
                mitem(2) = ""
                mitem(3) = ""
                mitem(4) = ""
                mitem(5) = ""
                mitem(6) = ""
                mitem(7) = ""
                mitem(8) = ""
                mitem(9) = ""
                mitem(10) = ""
                If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                    mitem(0) = ToCompanyDateString(CDate(SreachData.Fields("dated").Value))
                Else
                    mitem(0) = Format(SreachData.Fields("dated").Value, "dd-MM-yyyy")
                End If
                mitem(1) = Trim(SreachData.Fields("vchno").Value)
                mitem(2) = SreachData.Fields("partyname").Value
                mitem(3) = FormatAmount((SreachData.Fields("billamt").Value), 2)
                ' An empty footer slot is seeded with 0 because CDbl on a blank string would raise
                ' an error; the same guard repeats for indices 4 to 8.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                ' The total is stored as a formatted string and converted back with CDbl on every
                ' row, so each slot must stay parseable between rows.
                Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + (SreachData.Fields("billamt").Value), 2)
                mitem(4) = FormatAmount((SreachData.Fields("taxamt1").Value), 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + (SreachData.Fields("taxamt1").Value), 2)
                mitem(5) = FormatAmount((SreachData.Fields("igstamt1").Value), 2)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + (SreachData.Fields("igstamt1").Value), 2)
                mitem(6) = FormatAmount((SreachData.Fields("cgstamt1").Value), 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                    Throw_Total_Footer(6) = 0
                End If
                Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + (SreachData.Fields("cgstamt1").Value), 2)
                mitem(7) = FormatAmount((SreachData.Fields("sgstamt1").Value), 2)
                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                    Throw_Total_Footer(7) = 0
                End If
                Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + (SreachData.Fields("sgstamt1").Value), 2)


                ' The other amount is derived rather than read: bill minus taxable and all three
                ' taxes. For example, bill 1180, taxable 1000, IGST 0, CGST 90 and SGST 90 give 0.
                mitem(8) = FormatAmount(SreachData.Fields("billamt").Value - (SreachData.Fields("taxamt1").Value + SreachData.Fields("igstamt1").Value + _
                      SreachData.Fields("cgstamt1").Value + SreachData.Fields("sgstamt1").Value), 2)

                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                    Throw_Total_Footer(8) = 0
                End If
                ' The footer adds the same derived difference, so the total of column 8 always
                ' equals the sum of the rows shown.
                Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + (SreachData.Fields("billamt").Value - (SreachData.Fields("taxamt1").Value + SreachData.Fields("igstamt1").Value + _
                      SreachData.Fields("cgstamt1").Value + SreachData.Fields("sgstamt1").Value)), 2)

                mlistitem = New ListViewItem(mitem)
                ' The tag holds "vchcode;seriescode;" so code working with a selected row can
                ' locate its voucher.
                mlistitem.Tag = SreachData.Fields("Vchcode").Value & ";" & SreachData.Fields("SeriesCode").Value & ";"
                MastList.Items.Add(mlistitem)
                SreachData.MoveNext()
            End While
            SreachData.Close()

        End If
        ' Runs after either branch, so every call ends with both flags set and the progress bar
        ' hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
