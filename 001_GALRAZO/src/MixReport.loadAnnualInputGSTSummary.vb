' Builds a GST summary grid for one month or one quarter from the gstsummary table and fills the
' passed ListView with it. ReportFilters picks the period (index 0, with the quarter at 1 and the
' month at 2) and the voucher set (index 4, then index 5 on the sales side or index 6 on the
' inward side), and these choose one of several SQL texts. A grouped query is read first: each
' record adds a header or spacer row and a per-rate detail row whose Tag holds a
' semicolon-separated follow-up report string. A second, ungrouped query with the same voucher
' filter then adds the Total row between dashed rules. Both exit paths hide the progress bar and
' set AppGlobals.tmpentercnt and AppGlobals.reportAbort to True.
Imports ADODB
Imports Microsoft.Win32
Imports System.Math
Partial Public Class MixReport
    ''' <summary>
    ''' All parameters are ByRef. The controls are filled in place, and ReportReload is both read
    ''' and written here, so the caller's flag changes after the first run. ReportFilters must hold
    ''' at least seven entries, because indices 0 to 6 are read below.
    ''' </summary>
    Sub loadAnnualInputGSTSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Progress counter used only by the totals loop. It is set to 1 just before that loop.
        Dim cnt As Long
        ' When the refresh box is ticked and the caller's ReportReload flag is already True,
        ' nothing is rebuilt. The method only sets the global flags, hides the progress bar and
        ' returns, so the grid keeps its current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so a later call with RefreshReport ticked takes the early exit
        ' above until the caller clears the flag again.
        ReportReload = True
        LableHading.Text = "Annual GST Summary"
        ' Removes all rows and columns, so the seven columns added below always start at index 0
        ' and line up with DataSource(0) to DataSource(6).
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        '-------Setting Grid Header Style---------
        gridheadstyle(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        '-------Adding Column Header---------
        MastList.Columns.Add("Type ", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Details", 170, HorizontalAlignment.Left)
        MastList.Columns.Add("Taxable Amt. ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("IGST ", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("CGST ", 150, HorizontalAlignment.Right)
        ' Only the header text of the fifth amount column changes. The values placed under it come
        ' from the sgst field in both cases.
        If AppGlobals.Comp_UTState = True Then
            MastList.Columns.Add("UTSGST ", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("SGST ", 150, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Total Tax ", 150, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Eleven slots are declared, but only indices 0 to 6 are written, one per column. The same
        ' array is reused for every row, so each row first blanks the slots it depends on.
        Dim DataSource(10) As String
        ' Called after all seven columns exist, passing the key "AnnualInputGSTSummary" together
        ' with the list.
        applyHeaderStyle("AnnualInputGSTSummary", MastList)
        ' Any value other than "MONTHLY" is handled as quarterly, and this same test steers every
        ' query and Tag choice below.
        If ReportFilters(0) = "MONTHLY" Then
            Lbl_Header3.Text = "Month : " & ReportFilters(2)
        Else
            Lbl_Header3.Text = "Quarter : " & ReportFilters(1)
        End If

        Dim XMastList As ListViewItem
        ' Holds the month number of the previous record for the header row. Starting at -1 means
        ' the first record never matches, since SQL month() yields 1 to 12, so the first record
        ' always gets a month header.
        Dim xmname As Integer = -1
        ' A second previous-month tracker. It is updated at the same point in each loop pass as
        ' xmname, so it marks the first detail row of every month with "Input GST".
        Dim xHSNmname As Integer = -1
        ' Used only in quarterly mode. It remembers the last month name printed, so the same name
        ' is not printed twice in a row.
        Dim XGSTRatemname As String = ""
        Dim SqlQuery As String

        ' "ALL" and "Output RCM" share one voucher filter: types 2 and 10, plus tran1 vouchers of
        ' types 17, 18 or 19 whose t1 is one of the three listed note or expense labels. "Inward
        ' Supply" narrows this by ReportFilters(6). Every other value falls to the sales-side
        ' branch, which is driven by ReportFilters(5).
        If ReportFilters(4) = "ALL" Or ReportFilters(4) = "Output RCM" Then
            If ReportFilters(0) = "MONTHLY" Then
                ' The inner query sums each day's amounts per IGST rate, CGST+SGST rate,
                ' LocalInterState flag and taxrate. The outer query re-sums those day rows per
                ' month, flag, IGST rate and combined rate. Example: 1000 and 500 at 9%+9% local
                ' on one day give an inner row with taxableamt1 1500, cgst1 135, sgst1 135 and
                ' totalgst1 270, shown as "@ 18% (Local)".
                SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                           & " FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,sum((cgstamt) + (sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                           & "  from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,igstper,CSgstper1"
            Else
                ' Same SQL as the monthly text, except that the month test becomes an IN list.
                ' Whatever Qutrmonths returns for ReportFilters(1) is spliced in directly, so it
                ' must be a comma-separated list of month numbers.
                SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                           & " FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                           & "  from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,igstper,CSgstper1"
            End If
        ElseIf ReportFilters(4) = "Inward Supply" Then
            ' "Nett Purchase" uses the same voucher filter and grouping as the "ALL"/"Output RCM"
            ' case. The only difference is that the closing part of the outer query is appended in
            ' a second statement.
            If ReportFilters(6) = "Nett Purchase" Then
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate"
                    ' Closes the derived table and adds the outer grouping. Without this, the text
                    ' would end inside the subquery.
                    SqlQuery += ")  AS v group by mname,LocalInterState,igstper,CSgstper1"
                Else
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate"
                    SqlQuery += ")  AS v group by mname,LocalInterState,igstper,CSgstper1"
                End If
            ElseIf ReportFilters(6) = "Purchase Only" Then
                ' "Purchase Only" drops type 10 and the notes received. It keeps type 2, tran1
                ' vouchers of type 16 labelled as B2B, RCM/unregistered or tax-paid B2C expense,
                ' and type 19 vouchers labelled 'Registered Expense (B2B)'.
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 2 & ") or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(" & 16 & ")) or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(" & 19 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,igstper,CSgstper1"
                Else
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 2 & ") or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(" & 16 & ")) or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(" & 19 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,igstper,CSgstper1"
                End If
            Else
                ' Any other ReportFilters(6) value keeps only type 10 and the credit or debit
                ' notes received against purchase, with tran1 types 17 and 18.
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,igstper,CSgstper1"
                Else
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,igstper,CSgstper1"
                End If
            End If
        Else
            ' Sales side: "Nett Sale" combines types 9 and 3 with the credit and debit notes
            ' issued against sale.
            If ReportFilters(5) = "Nett Sale" Then
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 9 & "," & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate"
                    ' Sales-side queries also group the outer level by taxrate, so two records in
                    ' the same month and rate pair can still be separate rows when their taxrate
                    ' differs.
                    SqlQuery += " )  AS v group by mname,LocalInterState,taxrate,igstper,CSgstper1"
                Else
                    ' The quarterly sales texts return taxrate in the outer SELECT, while the
                    ' monthly "Nett Sale" text groups by it without returning it. The loop never
                    ' reads taxrate, so both shapes fill the grid the same way.
                    SqlQuery = "SELECT mname ,LocalInterState, taxrate , Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 9 & "," & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate"
                    SqlQuery += " )  AS v group by mname,LocalInterState,taxrate,igstper,CSgstper1"
                End If
            ElseIf ReportFilters(5) = "Sale Only" Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' "Sale Only" keeps vchtype 9 alone and uses no tran1 lookup.
                    SqlQuery = "SELECT mname ,LocalInterState, taxrate , Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where vchtype in (9) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,taxrate,igstper,CSgstper1"
                Else
                    SqlQuery = "SELECT mname ,LocalInterState, taxrate , Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where vchtype in (9) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,taxrate,igstper,CSgstper1"
                End If
            Else
                ' The remaining sales choice keeps type 3 plus the credit and debit notes issued
                ' against sale.
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery = "SELECT mname ,LocalInterState, taxrate , Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,taxrate,igstper,CSgstper1"
                Else
                    SqlQuery = "SELECT mname ,LocalInterState, taxrate , Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst" _
                               & " FROM (select month(dated) as mname,dated,LocalInterState,taxrate,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1,sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  " _
                               & "  from gstsummary where (vchtype in (" & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate)  AS v group by mname,LocalInterState,taxrate,igstper,CSgstper1"
                End If
            End If
        End If



        Dim RSData As New ADODB.Recordset
        ' Runs whichever text the branches built. Each record is one month and rate combination.
        RSData = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
        ' Every record adds two list items: first a chocolate-coloured header or spacer row, then
        ' the detail row with the amounts.
        While RSData.EOF = False
            DataSource(0) = ""
            DataSource(1) = ""
            DataSource(2) = ""
            DataSource(3) = ""
            DataSource(4) = ""
            DataSource(5) = ""
            DataSource(6) = ""
            ' A new month gets a header line in the Details column. If the month is unchanged, the
            ' header row is left fully blank, so a blank chocolate row still comes before each
            ' further detail row of that month.
            If xmname <> RSData.Fields("mname").Value Then
                DataSource(0) = ""
                If ReportFilters(0) = "MONTHLY" Then
                    ' Monthly mode formats the month number with prtMonthNo and False. Quarterly
                    ' mode below uses prtMonth instead.
                    DataSource(1) = "*****" & prtMonthNo(RSData.Fields("mname").Value, False) & "*****"
                Else
                    ' In quarterly mode the name is printed only when it differs from the last one
                    ' printed. Since xmname has already detected a month change here, this is a
                    ' second check on the same change.
                    If XGSTRatemname <> prtMonth(RSData.Fields("mname").Value) Then
                        DataSource(1) = "*****" & prtMonth(RSData.Fields("mname").Value) & "*****"
                    Else
                        DataSource(1) = ""
                    End If
                    XGSTRatemname = prtMonth(RSData.Fields("mname").Value)
                End If
                DataSource(2) = "" : DataSource(3) = "" : DataSource(4) = "" : DataSource(5) = "" : DataSource(6) = ""
            Else
                DataSource(0) = "" : DataSource(1) = "" : DataSource(2) = ""
                DataSource(3) = "" : DataSource(4) = ""
                DataSource(5) = "" : DataSource(6) = ""
            End If
            ' Updated only after the header is decided, because the comparison above needs the
            ' previous record's month.
            xmname = RSData.Fields("mname").Value
            XMastList = New ListViewItem(DataSource)
            XMastList.ForeColor = Color.Chocolate
            ' The header row is added before the detail row, so it always appears directly above
            ' the first rate of its month.
            MastList.Items.Add(XMastList)

            ' "Input GST" appears in the Type column only on the first detail row of each month.
            ' Later rates of the same month leave that cell empty.
            If xHSNmname <> RSData.Fields("mname").Value Then
                DataSource(0) = "Input GST"
            Else
                DataSource(0) = ""
            End If
            xHSNmname = RSData.Fields("mname").Value

            ' The label is chosen in order. A nonzero IGST rate wins and is shown as inter-state,
            ' even if the combined CGST+SGST rate is also nonzero. Otherwise a nonzero combined
            ' rate is shown as local.
            If RSData.Fields("igstper").Value <> 0 Then
                DataSource(1) = " @ " & RSData.Fields("igstper").Value & "% (Inter-State)"
            ElseIf RSData.Fields("CSgstper").Value Then
                DataSource(1) = " @ " & RSData.Fields("CSgstper").Value & "% (Local)"
            ElseIf RSData.Fields("igstper").Value = 0 And RSData.Fields("CSgstper").Value = 0 Then
                If RSData.Fields("LocalInterState").Value = 0 Then
                    DataSource(1) = "Zero Rated (Local)"
                Else
                    DataSource(1) = "Zero Rated (Inter-State)"
                End If
            End If


            ' SUM over no non-null values returns NULL, so each amount falls back to a formatted
            ' zero instead of passing DBNull to prtAmt.
            If IsDBNull(RSData.Fields("taxableamt").Value) = False Then
                DataSource(2) = prtAmt(RSData.Fields("taxableamt").Value, 2)
            Else
                DataSource(2) = prtAmt(0, 2)
            End If
            If IsDBNull(RSData.Fields("igst").Value) = False Then
                DataSource(3) = prtAmt(RSData.Fields("igst").Value, 2)
            Else
                DataSource(3) = prtAmt(0, 2)
            End If
            If IsDBNull(RSData.Fields("cgst").Value) = False Then
                DataSource(4) = prtAmt(RSData.Fields("cgst").Value, 2)
            Else
                DataSource(4) = prtAmt(0, 2)
            End If
            If IsDBNull(RSData.Fields("sgst").Value) = False Then
                DataSource(5) = prtAmt(RSData.Fields("sgst").Value, 2)
            Else
                DataSource(5) = prtAmt(0, 2)
            End If
            If IsDBNull(RSData.Fields("totalgst").Value) = False Then
                DataSource(6) = prtAmt(RSData.Fields("totalgst").Value, 2)
            Else
                DataSource(6) = prtAmt(0, 2)
            End If
            ' The detail row gets a Tag string. It has the follow-up report key, the period kind,
            ' then the period fields, the rate and a last field, each followed by a semicolon. The
            ' rate tests are in the same order as the Details label above, so the key always
            ' matches that label.
            XMastList = New ListViewItem(DataSource)
            If RSData.Fields("igstper").Value <> 0 Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' Monthly layout: the quarter field is empty and the month filter appears
                    ' twice. Example: with month M, IGST rate 18 and ReportFilters(3) F, the Tag
                    ' is "AnnualIGSTSummary2;MONTHLY;;M;;M;18;F;".
                    XMastList.Tag = "AnnualIGSTSummary2;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RSData.Fields("igstper").Value & ";" & ReportFilters(3) & ";"
                Else
                    ' Quarterly layout is different: the quarter value sits in the third and fifth
                    ' fields, and the fourth and sixth fields are empty. Anything that splits the
                    ' Tag has to index by period kind.
                    XMastList.Tag = "AnnualIGSTSummary2;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RSData.Fields("igstper").Value & ";" & ReportFilters(3) & ";"
                End If
            ElseIf RSData.Fields("CSgstper").Value <> 0 Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' Same layout as the IGST Tag, but it carries the combined CGST+SGST rate
                    ' under the key AnnualCGSTSummary2.
                    XMastList.Tag = "AnnualCGSTSummary2;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RSData.Fields("csgstper").Value & ";" & ReportFilters(3) & ";"
                Else
                    XMastList.Tag = "AnnualCGSTSummary2;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RSData.Fields("csgstper").Value & ";" & ReportFilters(3) & ";"
                End If
            ElseIf RSData.Fields("igstper").Value = 0 And RSData.Fields("CSgstper").Value = 0 Then
                ' Both LocalInterState branches build the same strings. The zero-rated Tag always
                ' ends with "Local" in monthly mode and "Center" in quarterly mode, and its rate
                ' field is the combined rate, which is 0 here.
                If RSData.Fields("LocalInterState").Value = 0 Then
                    If ReportFilters(0) = "MONTHLY" Then
                        XMastList.Tag = "AnnualZeroGSTSummary2;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RSData.Fields("csgstper").Value & ";" & "Local" & ";"
                    Else
                        XMastList.Tag = "AnnualZeroGSTSummary2;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RSData.Fields("csgstper").Value & ";" & "Center" & ";"
                    End If
                Else
                    If ReportFilters(0) = "MONTHLY" Then
                        XMastList.Tag = "AnnualZeroGSTSummary2;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RSData.Fields("csgstper").Value & ";" & "Local" & ";"
                    Else
                        XMastList.Tag = "AnnualZeroGSTSummary2;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RSData.Fields("csgstper").Value & ";" & "Center" & ";"
                    End If
                End If
            End If
            MastList.Items.Add(XMastList)

            ' Moving on after both items are added keeps the two rows per record together.
            RSData.MoveNext()
        End While
        Dim SqlQuery1 As String
        ' The totals query uses the same branch tree and voucher filters as the detail query but
        ' has no GROUP BY. It therefore returns one aggregate row for the whole period.
        If ReportFilters(4) = "ALL" Or ReportFilters(4) = "Output RCM" Then
            If ReportFilters(0) = "MONTHLY" Then
                SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                           & " from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
            Else
                SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                           & " from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
            End If
        ElseIf ReportFilters(4) = "Inward Supply" Then
            If ReportFilters(6) = "Nett Purchase" Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' The nested forms compute one aggregate row and then re-sum it, so they give
                    ' the same totals as the direct sum used in the other branches.
                    SqlQuery1 = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1" _
                          & " from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
                    ' Closes the derived table opened in the SELECT above. Without it, the
                    ' statement would be left open.
                    SqlQuery1 += " ) as v"
                Else
                    SqlQuery1 = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1" _
                          & " from gstsummary where (vchtype in (" & 2 & "," & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(" & 17 & "," & 18 & "," & 19 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
                    SqlQuery1 += " ) as v"
                End If
            ElseIf ReportFilters(6) = "Purchase Only" Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' The totals filter matches the detail filter for "Purchase Only", so the
                    ' Total row adds up the same vouchers as the detail rows.
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                          & " from gstsummary where (vchtype in (" & 2 & ") or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(" & 16 & ")) or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(" & 19 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
                Else
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                          & " from gstsummary where (vchtype in (" & 2 & ") or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(" & 16 & ")) or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(" & 19 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
                End If
            Else
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                          & " from gstsummary where (vchtype in (" & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
                Else
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                          & " from gstsummary where (vchtype in (" & 10 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
                End If
            End If
        Else
            If ReportFilters(5) = "Nett Sale" Then
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery1 = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1" _
                          & " from gstsummary where (vchtype in (" & 9 & "," & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
                    SqlQuery1 += " ) as v"
                Else
                    SqlQuery1 = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1" _
                             & " from gstsummary where (vchtype in (" & 9 & "," & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
                    SqlQuery1 += " ) as v"
                End If
            ElseIf ReportFilters(5) = "Sale Only" Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' With no matching vouchers, the single aggregate row still comes back with
                    ' NULL sums, so the Total row shows formatted zeros.
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                             & " from gstsummary where vchtype in (9) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
                Else
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                             & " from gstsummary where vchtype in (9) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
                End If
            Else
                If ReportFilters(0) = "MONTHLY" Then
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                          & " from gstsummary where (vchtype in (" & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) = " & prtMonthNameReturnMonNo(ReportFilters(2)) & ""
                Else
                    SqlQuery1 = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax" _
                          & " from gstsummary where (vchtype in (" & 3 & ") or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(" & 17 & "," & 18 & "))) and month(dated) in (" & Qutrmonths(ReportFilters(1)) & ") "
                End If
            End If
        End If
        Dim RsTotal As New ADODB.Recordset
        ' Same executor call and second argument as the detail query.
        RsTotal = QueryExecutor.RunSqlQueryReturn(SqlQuery1, 1)
        ' cnt is reset here before use so that the progress
        ' ratio starts at the first total row.
        cnt = 1
        ' Normally runs once, because the totals query returns one row. Each pass adds a dashed
        ' rule and a Total row.
        While RsTotal.EOF = False
            ' The flag is read at the top of each pass, and a True value skips straight to
            ' ReportEnd, leaving out the Total and the closing rule. This method sets the flag to
            ' True on both exits and never clears it, so it must be False on entry for the totals
            ' to appear.
            If AppGlobals.reportAbort = True Then GoTo ReportEnd

            ' For the usual single row: cnt 1 divided by RecordCount 1, times 100, gives 100, so
            ' the bar is full when the total is drawn.
            PrgressBar.Value = (cnt / RsTotal.RecordCount) * 100
            cnt = cnt + 1
            ' The first seven assignments clear the reused array. The next seven overwrite them
            ' with the dashed rule drawn above the total.
            DataSource(0) = ""
            DataSource(1) = ""
            DataSource(2) = ""
            DataSource(3) = ""
            DataSource(4) = ""
            DataSource(5) = ""
            DataSource(6) = ""
            DataSource(0) = ""
            DataSource(1) = "--------------------"
            DataSource(2) = "-----------------"
            DataSource(3) = "-----------------"
            DataSource(4) = "-----------------"
            DataSource(5) = "-----------------"
            DataSource(6) = "-----------------"
            XMastList = New ListViewItem(DataSource)
            MastList.Items.Add(XMastList)

            ' Column 0 stays empty and column 1 reads "Total". The amount columns follow the same
            ' DBNull-to-zero rule as the detail rows.
            DataSource(0) = "" : DataSource(1) = "Total"
            If IsDBNull(RsTotal.Fields("taxableamt").Value) = False Then
                DataSource(2) = prtAmt(RsTotal.Fields("taxableamt").Value, 2)
            Else
                DataSource(2) = prtAmt(0, 2)
            End If
            If IsDBNull(RsTotal.Fields("igst").Value) = False Then
                DataSource(3) = prtAmt(RsTotal.Fields("igst").Value, 2)
            Else
                DataSource(3) = prtAmt(0, 2)
            End If
            If IsDBNull(RsTotal.Fields("cgst").Value) = False Then
                DataSource(4) = prtAmt(RsTotal.Fields("cgst").Value, 2)
            Else
                DataSource(4) = prtAmt(0, 2)
            End If
            If IsDBNull(RsTotal.Fields("sgst").Value) = False Then
                DataSource(5) = prtAmt(RsTotal.Fields("sgst").Value, 2)
            Else
                DataSource(5) = prtAmt(0, 2)
            End If
            ' The totals query names this column totaltax, while the detail query uses totalgst.
            ' Each loop reads the name its own query returns.
            If IsDBNull(RsTotal.Fields("totaltax").Value) = False Then
                DataSource(6) = prtAmt(RsTotal.Fields("totaltax").Value, 2)
            Else
                DataSource(6) = prtAmt(0, 2)
            End If
            XMastList = New ListViewItem(DataSource)
            MastList.Items.Add(XMastList)
            RsTotal.MoveNext()
        End While
        ' The closing rule is drawn once after the loop. It is skipped when the abort flag jumps
        ' to ReportEnd.
        DataSource(0) = ""
        DataSource(1) = "--------------------"
        DataSource(2) = "-----------------"
        DataSource(3) = "-----------------"
        DataSource(4) = "-----------------"
        DataSource(5) = "-----------------"
        DataSource(6) = "-----------------"
        XMastList = New ListViewItem(DataSource)
        MastList.Items.Add(XMastList)

' Shared exit for normal completion and abort. It sets the same globals and hides the bar in the
' same way as the early exit at the top.
ReportEnd:
        AppGlobals.tmpentercnt = True
        ' Left True on exit. Until other code sets it back to False, a later run's totals loop
        ' will jump here at once.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form process pending window messages, so the hidden progress bar is repainted
        ' before control returns.
        Application.DoEvents()
        Exit Sub
    End Sub

End Class
