' Builds the Annual GST Summary report in a ListView. It clears the list and headings, picks one
' of several SQL texts from the filter strings in ReportFilters, and lists gstsummary figures
' grouped by month, tax rate and local/inter-state flag. A second query over the same selection
' returns one aggregate row, written as the Total line between dashed separators. Each rate row
' carries a semicolon-separated Tag describing its period and rate. The shared flags reportAbort
' and Tmpentercnt, the counter reccnt and the ByRef ReportReload decide whether a call loads or
' only ends a pending load, and every path finishes at loadbreak.
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 holds MONTHLY or another period mode, 1 the
    ''' quarter passed to jobno, 2 the month passed to Month, and 3 a value copied into row tags.
    ''' Index 4 holds the supply type, 5 the sale variant and 6 the purchase variant. The header and
    ''' footer labels and Throw_Total_Footer are handed on to MonthlyHeading.
    ''' </summary>
    Public Sub loadAnnualOutputGSTSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Both SQL texts built below go through RunSqlQueryReturn with the argument 1, and each
        ' result is used as an ADODB.Recordset.
        Dim gDbTrn As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor

        ' When the Refresh box is checked and a report is already loaded (ReportReload True),
        ' nothing is queried. The call only sets the stop flags, hides the bar and falls through
        ' to loadbreak, which repeats those steps. To force a reload the caller must pass
        ' ReportReload False or leave the box unchecked.
        If RefreshReport.Checked = True And ReportReload = True Then
            Tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form process pending messages so the hidden bar is repainted before the
            ' method returns.
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so this tells the caller a load has happened, and a later
            ' call with Refresh checked takes the stop path above.
            ReportReload = True
            LableHading.Text = "Annual GST Summary"
            ' Columns are cleared as well as items because the column set is rebuilt below; old
            ' columns left in place would misalign the seven fields each row supplies.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' MonthlyHeading is given the header and footer labels and the Throw_Total_Footer
            ' array before any column is added.
            Call MonthlyHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Seven columns in fixed order, and Fields(0) to Fields(6) of every row map to them by
            ' position. Adding or moving a column means changing every Fields assignment in this
            ' method.
            MastList.Columns.Add("Type ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Details", 170, HorizontalAlignment.Left)
            MastList.Columns.Add("Taxable Amt. ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST ", 150, HorizontalAlignment.Right)
            ' Only the caption differs for a union territory company; the value shown under it is
            ' still the sgst sum.
            If Comp_UTState = True Then
                MastList.Columns.Add("UTSGST ", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST ", 150, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Total Tax ", 150, HorizontalAlignment.Right)

            ' Details view is what makes the subitem columns visible; the other ListView views
            ' show only the first text of each item.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Eleven slots are allocated but only indexes 0 to 6 fall under visible columns. The
            ' same array is reused for every row, so each row resets the slots it shows before
            ' filling them.
            Dim Fields(0 To 10) As String
            ' Runs after the columns exist and before any rows are added, under the report key
            ' AnnualOutputGSTSummary.
            Call ReportConfiguration("AnnualOutputGSTSummary", MastList)
            ' Written after MonthlyHeading, so this period text is what the label ends with. It
            ' shows the month in ReportFilters(2) in MONTHLY mode and otherwise the quarter in
            ' ReportFilters(1).
            If ReportFilters(0) = "MONTHLY" Then
                Lbl_Header3.Text = "Month : " & ReportFilters(2)
            Else
                Lbl_Header3.Text = "Quarter : " & ReportFilters(1)
            End If

            ' Lv is reassigned for every row added; each New ListViewItem copies the current
            ' Fields texts, so changing Fields afterwards does not alter rows already added.
            Dim Lv As ListViewItem
            Dim vchcode As Integer = -1
            Dim saletaxmonth As Integer = -1
            ' Holds the last quarter-mode heading text from cityname, so a heading is printed only
            ' when that text changes.
            Dim Tmt As String = ""
            ' Tmt_Header is the last mname given a heading or spacer row, and Tmt_Header1 the last
            ' mname given the Output GST label. The start value -1 never equals a month number, so
            ' the first record always opens a group.
            Dim Tmt_Header As Integer = -1
            Dim Tmt_Header1 As Integer = -1
            Dim mix As String
            ' The SQL is picked by supply type in ReportFilters(4). ALL and Output RCM share one
            ' voucher filter, Inward Supply is split by ReportFilters(6), and every other value by
            ' ReportFilters(5). Within each case, MONTHLY filters on one month number and any
            ' other mode on the list from jobno. Every combination assigns mix, so the query below
            ' always has text.
            If ReportFilters(4) = "ALL" Or ReportFilters(4) = "Output RCM" Then
                If ReportFilters(0) = "MONTHLY" Then
                    ' Two-level query. The inner select sums gstsummary per date, rate pair,
                    ' taxrate and LocalInterState, and the outer one re-sums per month (mname),
                    ' LocalInterState, igstper and combined CGST+SGST rate. Example: 9%+9% sales
                    ' on two dates in one month give two inner rows with CSgstper1 18, which merge
                    ' into one outer row at 18% with their amounts added.
                    mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                            "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1," & _
                            "sum(igstamt) as igst1,sum((cgstamt) + (sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                    ' Only the month part of dated is compared with Month(ReportFilters(2)), so
                    ' rows of that month from every year present in gstsummary are included. Rows
                    ' qualify by vchtype 9 or 3, or by a vchcode whose tran1 row carries one of
                    ' the two sale note descriptions with vchtype 17 or 18.
                    mix = mix & "  from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate) " & _
                            " AS v group by mname,LocalInterState,igstper,CSgstper1"
                Else
                    ' Quarter form of the same query; apart from how CSgst1 is written, only the
                    ' month filter on the next line changes.
                    mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                           "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1," & _
                           "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                    ' The text from jobno(ReportFilters(1)) is placed inside in ( ... ), so it
                    ' must be valid there as a list of month numbers to compare with month(dated).
                    mix = mix & "  from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate) " & _
                           " AS v group by mname,LocalInterState,igstper,CSgstper1"
                End If
            ElseIf ReportFilters(4) = "Inward Supply" Then
                ' Nett Purchase keeps CSgstper1 as an outer grouping key, as the output query
                ' does. It takes vchtype 2 and 10 plus vouchers of types 17, 18 and 19 whose tran1
                ' description is a purchase note or Registered Expense (B2B).
                If ReportFilters(6) = "Nett Purchase" Then
                    If ReportFilters(0) = "MONTHLY" Then
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                             "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1," & _
                             "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (2,10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(17,18,19))) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate"
                        ' The derived table's closing parenthesis and alias are added in a
                        ' separate statement; mix is valid SQL only once this line has run.
                        mix = mix & ") " & _
                                " AS v group by mname,LocalInterState,igstper,CSgstper1"
                    Else
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, (CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                               "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,(cgstper+sgstper) as  CSgstper1," & _
                               "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (2,10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(17,18,19))) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,LocalInterState,taxrate order by taxrate"
                        mix = mix & ") " & _
                               " AS v group by mname,LocalInterState,igstper,CSgstper1"
                    End If
                ElseIf ReportFilters(6) = "Purchase Only" Then
                    ' Purchase Only selects vchtype 2, type 16 vouchers with one of three expense
                    ' descriptions, and type 19 vouchers described as Registered Expense (B2B).
                    If ReportFilters(0) = "MONTHLY" Then
                        ' From here on, every outer select groups only by mname, LocalInterState
                        ' and igstper and returns CSgstper as Sum(CSgstper1), where CSgstper1 is
                        ' itself sum(cgstper+sgstper) over its inner group. In the ALL and Nett
                        ' Purchase queries above, the same column is a grouping key returned
                        ' unchanged.
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                             "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                             "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (2) or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(16)) " & _
                                   "or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(19))) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                               " AS v group by mname,LocalInterState,igstper"
                    Else
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                            "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                            "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (2) or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(16)) " & _
                                    "or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(19))) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                               " AS v group by mname,LocalInterState,igstper"
                    End If
                Else
                    ' Remaining Inward Supply case: only vchtype 10 and the purchase notes of
                    ' types 17 and 18.
                    If ReportFilters(0) = "MONTHLY" Then
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                          "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                          "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    Else
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                            "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                            "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    End If
                End If
            Else
                ' Any supply type other than ALL, Output RCM or Inward Supply lands here and is
                ' split by ReportFilters(5).
                If ReportFilters(5) = "Nett Sale" Then
                    If ReportFilters(0) = "MONTHLY" Then
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                          "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                          "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        ' Nett Sale uses the same voucher filter as the ALL branch and differs
                        ' from it only in the outer grouping and the summed CSgstper.
                        mix = mix & "  from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate"
                        mix = mix & " ) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    Else
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                         "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                         "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate"
                        mix = mix & " ) " & _
                                     " AS v group by mname,LocalInterState,igstper"
                    End If
                ElseIf ReportFilters(5) = "Sale Only" Then
                    ' Sale Only keeps vchtype 9 alone, with no tran1 lookup.
                    If ReportFilters(0) = "MONTHLY" Then
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                          "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                          "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where vchtype in (9) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    Else
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                         "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                         "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where vchtype in (9) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    End If
                Else
                    ' Any other sale variant takes vchtype 3 and the two sale notes, leaving
                    ' vchtype 9 out.
                    If ReportFilters(0) = "MONTHLY" Then
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                               "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                               "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2)) & " group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    Else
                        mix = "SELECT mname ,LocalInterState, Sum(taxableamt1) AS taxableamt, igstper, Sum(CSgstper1) AS CSgstper, Sum(igst1) AS igst, Sum(CSgst1) AS CSgst, Sum(cgst1) AS cgst, Sum(sgst1) AS sgst, Sum(totalgst1) AS totalgst " & _
                                "FROM (select month(dated) as mname,dated,taxrate,LocalInterState,sum(taxamt) as taxableamt1,igstper,sum(cgstper+sgstper) as  CSgstper1," & _
                                "sum(igstamt) as igst1,(sum(cgstamt) + sum(sgstamt) ) as CSgst1,sum(cgstamt) as cgst1 ,sum(sgstamt) as sgst1, (sum(igstamt) + sum(cgstamt) + sum(sgstamt) ) as totalgst1  "
                        mix = mix & "  from gstsummary where (vchtype in (3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") group by dated,igstper,cgstper,sgstper,taxrate,LocalInterState order by taxrate) " & _
                                    " AS v group by mname,LocalInterState,igstper"
                    End If
                End If
            End If

            Dim RsGstSummSha As New ADODB.Recordset
            ' The recordset is read forward once with MoveNext until EOF. An empty result adds no
            ' rate rows, and only the totals section follows.
            RsGstSummSha = gDbTrn.RunSqlQueryReturn(mix, 1)

            ' This loop neither checks reportAbort nor moves the progress bar; only the totals
            ' loop below does either.
            While Not RsGstSummSha.EOF


                ' Reset so texts from the previous record cannot carry over into this record's
                ' heading row.
                Fields(0) = ""
                Fields(1) = ""
                Fields(2) = ""
                Fields(3) = ""
                Fields(4) = ""
                Fields(5) = ""
                Fields(6) = ""
                Fields(7) = ""

                ' A new mname opens a group with a heading. A record in the same month gets a
                ' blank spacer row instead, because every record adds one chocolate row either
                ' way.
                If Tmt_Header <> RsGstSummSha.Fields("mname").Value Then
                    Fields(0) = ""
                    If ReportFilters(0) = "MONTHLY" Then
                        ' mname is the month number from month(dated); it is passed to monthname
                        ' with False, and the result is framed by five asterisks on each side.
                        Fields(1) = "*****" & monthname(RsGstSummSha.Fields("mname").Value, False) & "*****"
                    Else
                        ' In quarter mode the heading text comes from cityname(mname) and is
                        ' printed only when it differs from the previous text in Tmt, so
                        ' consecutive months giving the same text share one heading.
                        If Tmt <> cityname(RsGstSummSha.Fields("mname").Value) Then
                            Fields(1) = "*****" & cityname(RsGstSummSha.Fields("mname").Value) & "*****"
                        Else
                            Fields(1) = ""
                        End If
                        ' Tmt is updated for every new mname, whether or not a heading was
                        ' printed.
                        Tmt = cityname(RsGstSummSha.Fields("mname").Value)
                    End If

                    Fields(2) = ""
                    Fields(3) = ""
                    Fields(4) = ""
                    Fields(5) = ""
                    Fields(6) = ""
                Else
                    Fields(0) = ""
                    Fields(1) = ""
                    Fields(2) = ""
                    Fields(3) = ""
                    Fields(4) = ""
                    Fields(5) = ""
                    Fields(6) = ""
                End If

                ' Stored after the comparison, so the next record is tested against this month.
                Tmt_Header = RsGstSummSha.Fields("mname").Value

                ' The heading or spacer row goes in before the detail row, so each record shows as
                ' a chocolate line followed, when its tax is non-zero, by its rate line.
                Lv = New ListViewItem(Fields)
                Lv.ForeColor = Color.Chocolate
                MastList.Items.Add(Lv)

                ' Only records with non-zero total tax get a detail row; the rest contribute just
                ' the heading or spacer row above.
                If RsGstSummSha.Fields("totalgst").Value <> 0 Then
                    ' Output GST is written once per month, on its first detail row. It is tracked
                    ' apart from Tmt_Header because heading rows are added even for records that
                    ' get no detail row.
                    If Tmt_Header1 <> RsGstSummSha.Fields("mname").Value Then
                        Fields(0) = "Output GST"
                    Else
                        Fields(0) = ""
                    End If
                    Tmt_Header1 = RsGstSummSha.Fields("mname").Value
                    ' A non-zero igstper wins, so igstper 18 gives " @ 18% (Inter-State)".
                    ' Otherwise a non-zero CSgstper, such as 12, gives " @ 12% (Local)". With both
                    ' zero, LocalInterState 0 means Zero Rated (Local) and any other value Zero
                    ' Rated (Inter-State).
                    If RsGstSummSha.Fields("igstper").Value <> 0 Then
                        Fields(1) = " @ " & RsGstSummSha.Fields("igstper").Value & "% (Inter-State)"
                    ElseIf RsGstSummSha.Fields("CSgstper").Value Then
                        Fields(1) = " @ " & RsGstSummSha.Fields("CSgstper").Value & "% (Local)"
                    ElseIf RsGstSummSha.Fields("igstper").Value = 0 And RsGstSummSha.Fields("CSgstper").Value = 0 Then
                        If RsGstSummSha.Fields("LocalInterState").Value = 0 Then
                            Fields(1) = "Zero Rated (Local)"
                        Else
                            Fields(1) = "Zero Rated (Inter-State)"
                        End If
                    End If
                    ' Each SUM column can come back as DBNull; such a value is shown as
                    ' FormatAmount(0, 2), so every amount cell holds a formatted number.
                    If Not IsDBNull(RsGstSummSha.Fields("taxableamt").Value) Then
                        Fields(2) = FormatAmount(RsGstSummSha.Fields("taxableamt").Value, 2)
                    Else
                        Fields(2) = FormatAmount(0, 2)
                    End If
                    If Not IsDBNull(RsGstSummSha.Fields("igst").Value) Then
                        Fields(3) = FormatAmount(RsGstSummSha.Fields("igst").Value, 2)
                    Else
                        Fields(3) = FormatAmount(0, 2)
                    End If
                    If Not IsDBNull(RsGstSummSha.Fields("cgst").Value) Then
                        Fields(4) = FormatAmount(RsGstSummSha.Fields("cgst").Value, 2)
                    Else
                        Fields(4) = FormatAmount(0, 2)
                    End If

                    If Not IsDBNull(RsGstSummSha.Fields("sgst").Value) Then
                        Fields(5) = FormatAmount(RsGstSummSha.Fields("sgst").Value, 2)
                    Else
                        Fields(5) = FormatAmount(0, 2)
                    End If

                    If Not IsDBNull(RsGstSummSha.Fields("totalgst").Value) Then
                        Fields(6) = FormatAmount(RsGstSummSha.Fields("totalgst").Value, 2)
                    Else
                        Fields(6) = FormatAmount(0, 2)
                    End If
                    ' The Tag is chosen by the same rate test as the Details text, and is set on
                    ' the new item before that item is added.
                    Lv = New ListViewItem(Fields)
                    If RsGstSummSha.Fields("igstper").Value <> 0 Then
                        If ReportFilters(0) = "MONTHLY" Then
                            ' Monthly layout: with ReportFilters(2) = M, igstper 18 and
                            ' ReportFilters(3) = F, the tag is
                            ' "AnnualIGSTSummary;MONTHLY;;M;;M;18;F;". The period sits in tokens 3
                            ' and 5 (counting from 0), the rate in token 6 and ReportFilters(3) in
                            ' token 7.
                            Lv.Tag = "AnnualIGSTSummary;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RsGstSummSha.Fields("igstper").Value & ";" & ReportFilters(3) & ";"

                        Else
                            ' Quarterly layout: with ReportFilters(1) = Q the tag is
                            ' "AnnualIGSTSummary;QUARTERLY;Q;;Q;;18;F;". The period moves to
                            ' tokens 2 and 4, while the rate stays in token 6 and ReportFilters(3)
                            ' in token 7.
                            Lv.Tag = "AnnualIGSTSummary;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RsGstSummSha.Fields("igstper").Value & ";" & ReportFilters(3) & ";"

                        End If
                    ElseIf RsGstSummSha.Fields("CSgstper").Value <> 0 Then
                        If ReportFilters(0) = "MONTHLY" Then
                            ' Same two layouts, with the name AnnualCGSTSummary and the combined
                            ' CGST+SGST rate in token 6.
                            Lv.Tag = "AnnualCGSTSummary;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RsGstSummSha.Fields("csgstper").Value & ";" & ReportFilters(3) & ";"
                        Else
                            Lv.Tag = "AnnualCGSTSummary;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RsGstSummSha.Fields("csgstper").Value & ";" & ReportFilters(3) & ";"
                        End If
                    ElseIf RsGstSummSha.Fields("igstper").Value = 0 And RsGstSummSha.Fields("CSgstper").Value = 0 Then
                        ' Both LocalInterState branches build identical tags. Token 6 holds
                        ' CSgstper, which is 0 here, and token 7 is the literal Local in MONTHLY
                        ' mode or Center otherwise, in place of ReportFilters(3).
                        If RsGstSummSha.Fields("LocalInterState").Value = 0 Then
                            If ReportFilters(0) = "MONTHLY" Then
                                Lv.Tag = "AnnualZeroGSTSummary;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RsGstSummSha.Fields("csgstper").Value & ";" & "Local" & ";"
                            Else
                                Lv.Tag = "AnnualZeroGSTSummary;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RsGstSummSha.Fields("csgstper").Value & ";" & "Center" & ";"
                            End If

                        Else
                            If ReportFilters(0) = "MONTHLY" Then
                                Lv.Tag = "AnnualZeroGSTSummary;MONTHLY;;" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(2) & ";" & RsGstSummSha.Fields("csgstper").Value & ";" & "Local" & ";"
                            Else
                                Lv.Tag = "AnnualZeroGSTSummary;QUARTERLY;" & ReportFilters(1) & ";" & "" & ";" & ReportFilters(1) & ";" & "" & ";" & RsGstSummSha.Fields("csgstper").Value & ";" & "Center" & ";"
                            End If
                        End If
                    End If
                    ' The detail row keeps the list's default fore colour, unlike the chocolate
                    ' heading rows.
                    MastList.Items.Add(Lv)
                End If
                RsGstSummSha.MoveNext()
            End While

            ' The totals SQL follows the same branch tree and voucher filters as mix but has no
            ' grouping, so it yields one row of sums over the whole month or quarter.
            Dim qry As String = Nothing
            If ReportFilters(4) = "ALL" Or ReportFilters(4) = "Output RCM" Then
                If ReportFilters(0) = "MONTHLY" Then
                    qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2))
                Else
                    qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ")"
                End If
            Else
                If ReportFilters(4) = "Inward Supply" Then
                    If ReportFilters(6) = "Nett Purchase" Then
                        If ReportFilters(0) = "MONTHLY" Then
                            ' The Nett forms wrap the sums in an outer select that sums the single
                            ' inner row again, so their figures equal those of the unwrapped form.
                            qry = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(" & _
                                  "select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1 from gstsummary where (vchtype in (2,10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(17,18,19))) and month(dated) = " & Month(ReportFilters(2))
                            qry = qry & " ) as v"
                        Else
                            qry = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(" & _
                                  "select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1 from gstsummary where (vchtype in (2,10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase','Registered Expense (B2B)') and t.vchtype in(17,18,19))) and month(dated) in (" & jobno(ReportFilters(1)) & ") "
                            qry = qry & " ) as v"
                        End If
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        If ReportFilters(0) = "MONTHLY" Then
                            ' Same voucher filter as the Purchase Only rate query, summed without
                            ' grouping.
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (2) or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(16)) " & _
                                "or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(19))) and month(dated) = " & Month(ReportFilters(2))
                        Else
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (2) or vchcode in(select vchcode from  tran1 as t where (t.t1='Registered Expense (B2B)' or t.t1='RCM/Unreg. Expense' or t.t1='Tax Paid Expense (B2C)') and t.vchtype in(16)) " & _
                               "or vchcode in(select vchcode from  tran1 as t where t.t1='Registered Expense (B2B)' and t.vchtype in(19))) and month(dated) in (" & jobno(ReportFilters(1)) & ") "

                        End If
                    Else
                        If ReportFilters(0) = "MONTHLY" Then
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2))
                        Else
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (10) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Cr. Note Received against Purchase','Dr. Note Received against Purchase') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") "
                        End If
                    End If
                Else
                    ' Nett Sale totals use the same voucher filter as the ALL branch, wrapped in
                    ' an outer sum like Nett Purchase.
                    If ReportFilters(5) = "Nett Sale" Then
                        If ReportFilters(0) = "MONTHLY" Then
                            qry = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(" & _
                                   "select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1 from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2))
                            qry = qry & " )" & _
                                        " as v"
                        Else
                            qry = "select sum(taxableamt1) as taxableamt ,sum(igst1) as igst,sum(cgst1) as cgst,sum(sgst1) as sgst,sum(totaltax1) as totaltax from(" & _
                                  "select sum(taxamt) as taxableamt1 ,sum(igstamt) as igst1,sum(cgstamt) as cgst1,sum(sgstamt) as sgst1,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax1 from gstsummary where (vchtype in (9,3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") "
                            qry = qry & " )" & _
                                        " as v"
                        End If
                    ElseIf ReportFilters(5) = "Sale Only" Then
                        If ReportFilters(0) = "MONTHLY" Then
                            ' Sale Only totals come from vchtype 9 alone.
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where vchtype in (9) and month(dated) = " & Month(ReportFilters(2))
                        Else
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where vchtype in (9) and month(dated) in (" & jobno(ReportFilters(1)) & ") "

                        End If
                    Else
                        If ReportFilters(0) = "MONTHLY" Then
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) = " & Month(ReportFilters(2))
                        Else
                            qry = "select sum(taxamt) as taxableamt ,sum(igstamt) as igst,sum(cgstamt) as cgst,sum(sgstamt) as sgst,(sum(igstamt)+sum(cgstamt)+sum(sgstamt)) as totaltax from gstsummary where (vchtype in (3) or vchcode in(select vchcode from  tran1 as t where t.t1 in('Dr. Note Issued against Sale','Cr. Note Issued against Sale') and t.vchtype in(17,18))) and month(dated) in (" & jobno(ReportFilters(1)) & ") "

                        End If
                    End If
                End If
            End If


            Dim RsGstSumm As New ADODB.Recordset
            RsGstSumm = gDbTrn.RunSqlQueryReturn(qry, 1)

            ' reccnt is shared state; it restarts at 1 here and counts the total rows for the
            ' progress bar.
            reccnt = 1
            While Not RsGstSumm.EOF

                ' reportAbort is checked before each total row. When it is True the method jumps
                ' to loadbreak, skipping the remaining totals and the closing separator.
                If reportAbort = True Then
                    GoTo loadbreak
                Else
                    ' The percentage comes from the row counter over RecordCount. With one total
                    ' row, reccnt 1 over RecordCount 1 gives 100, and reccnt then moves to 2.
                    PrgressBar.Value = (reccnt / RsGstSumm.RecordCount) * 100
                    reccnt = reccnt + 1
                End If

                ' Cleared first so no rate texts from the last detail row remain before the
                ' separator texts are set.
                Fields(0) = ""
                Fields(1) = ""
                Fields(2) = ""
                Fields(3) = ""
                Fields(4) = ""
                Fields(5) = ""
                Fields(6) = ""

                ' A dashed rule separates the rate rows from the Total row.
                Fields(0) = ""
                Fields(1) = "--------------------"
                Fields(2) = "-----------------"
                Fields(3) = "-----------------"
                Fields(4) = "-----------------"
                Fields(5) = "-----------------"
                Fields(6) = "-----------------"
                Lv = New ListViewItem(Fields)
                MastList.Items.Add(Lv)

                ' The Total row puts its label in the Details column and leaves Type empty.
                Fields(0) = ""
                Fields(1) = "Total"


                ' The same DBNull rule as the rate rows applies: a NULL sum, as when no gstsummary
                ' row matched, shows as FormatAmount(0, 2).
                If Not IsDBNull(RsGstSumm.Fields("taxableamt").Value) Then
                    Fields(2) = FormatAmount(RsGstSumm.Fields("taxableamt").Value, 2)
                Else
                    Fields(2) = FormatAmount(0, 2)
                End If
                If Not IsDBNull(RsGstSumm.Fields("igst").Value) Then
                    Fields(3) = FormatAmount(RsGstSumm.Fields("igst").Value, 2)
                Else
                    Fields(3) = FormatAmount(0, 2)
                End If
                If Not IsDBNull(RsGstSumm.Fields("cgst").Value) Then
                    Fields(4) = FormatAmount(RsGstSumm.Fields("cgst").Value, 2)
                Else
                    Fields(4) = FormatAmount(0, 2)
                End If

                If Not IsDBNull(RsGstSumm.Fields("sgst").Value) Then
                    Fields(5) = FormatAmount(RsGstSumm.Fields("sgst").Value, 2)
                Else
                    Fields(5) = FormatAmount(0, 2)
                End If

                If Not IsDBNull(RsGstSumm.Fields("totaltax").Value) Then
                    Fields(6) = FormatAmount(RsGstSumm.Fields("totaltax").Value, 2)
                Else
                    Fields(6) = FormatAmount(0, 2)
                End If
                Lv = New ListViewItem(Fields)
                MastList.Items.Add(Lv)

                ' The totals query has no grouping, so normally a single pass of this loop writes
                ' the separator and the Total row.
                RsGstSumm.MoveNext()

            End While

            ' Closing rule under the totals. Being outside the loop, it is added even when the
            ' totals query returns no rows, but not when reportAbort caused the jump.
            Fields(0) = ""
            Fields(1) = "--------------------"
            Fields(2) = "-----------------"
            Fields(3) = "-----------------"
            Fields(4) = "-----------------"
            Fields(5) = "-----------------"
            Fields(6) = "-----------------"
            Lv = New ListViewItem(Fields)
            MastList.Items.Add(Lv)

        End If
' Every path ends here, leaving Tmpentercnt and reportAbort True and the progress bar hidden.
' reportAbort must be False when the totals loop above starts, or no Total row is written.
loadbreak:
        Tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' Processes pending messages so the hidden bar and the newly added rows are painted.
        Application.DoEvents()

    End Sub

End Class
