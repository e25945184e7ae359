' Builds the "Output GST on RCM" report into a ListView from GST summary totals. A call made while
' the refresh box is checked and ReportReload is already True only raises the stop flags. Any
' other call rebuilds the columns and runs one grouped query. That query covers vouchers whose t1
' is 'Consolidated RCM Payable' within the filter date range. It adds one row per rate and
' local/inter-state group, adding each amount into Throw_Total_Footer at the same index as its
' column. Both paths end by setting the abort flags and hiding the progress bar.
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters(0) and ReportFilters(1) must hold the from and to dates, because both are
    ''' passed to CDate. ReportReload carries state between calls: a build sets it True, so the next
    ''' call with refresh checked takes the stop branch.
    ''' </summary>
    Public Sub loadOutPutRCM(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const FinancialDate As String = CompanyDateTypeAD
        Dim AAA As Integer

        ' The stop branch sets reportAbort, which the row loop below checks before each record so
        ' it can leave early. Nothing is cleared or rebuilt here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True   ''Make this True only for Stop Running Report Purposre

            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' This is set before the build, so a second call made while refresh is checked is
            ' treated as a stop request.
            ReportReload = True

            LableHading.Text = "Output GST on RCM"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            SetDefaultHeadFoot(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column order must match the order colItem is filled below. Cess and Acess are added
            ' under the same conditions used when filling values, so the indices stay aligned.
            ' With neither cess column, Total Tax is index 5. With both, it is index 7.
            MastList.Columns.Add("Details ", 360, HorizontalAlignment.Left)
            MastList.Columns.Add("Taxable Amt ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST ", 150, HorizontalAlignment.Right)
            If AppGlobals.Comp_UTState = True Then
                MastList.Columns.Add("UTSGST", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("SGST", 150, HorizontalAlignment.Right)
            End If
            If AppGlobals.Comp_EnableCess = True Or GlobalSetting.EnableCess = True Then
                MastList.Columns.Add("Cess ", 150, HorizontalAlignment.Right)
            End If
            If AppGlobals.Comp_EnableACess = True Or GlobalSetting.EnableAddCess = True Then
                MastList.Columns.Add("Acess ", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Total Tax ", 150, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The array has eleven slots (0 to 10), and at most eight are used. The loop blanks
            ' slots 0 to 9 for each row.
            Dim colItem(10) As String
            ReadReportView("OutPutRCM", MastList)
            ' When the company date type equals CompanyDateTypeAD, dates go through
            ' GetFormatedDate. Otherwise a fixed dd-MM-yyyy format is used.
            If AppGlobals.Comp_CompanyDateType = FinancialDate Then
                Lbl_Header2.Text = "Date From : " & GetFormatedDate(CDate(ReportFilters(0))) & " To : " & GetFormatedDate(CDate(ReportFilters(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            ' Both ends of the range are inclusive. The clause starts with " and" because it is
            ' appended straight after the vchcode IN condition.
            Dim DateSelection$ = " and dated >= " & GetSQLDate(CDate(ReportFilters(0)), 0, False) & " and  dated <= " & GetSQLDate(CDate(ReportFilters(1)), 0, False) & ""

            Dim sql As String
            ' Rows are grouped by the three rate columns plus LocalInterState. CSgstper adds the
            ' CGST and SGST rates, for example 9 + 9 = 18. totalgst sums only IGST, CGST and SGST,
            ' so cess and additional cess are not part of Total Tax.
            sql = " select sum(taxamt) as taxableamt,igstper,LocalInterState,(cgstper+sgstper) as CSgstper,sum(igstamt) as igst,(sum(cgstamt) + sum(sgstamt)) as CSgst,sum(cgstamt) as cgst ,sum(sgstamt) as sgst, (sum(igstamt) + sum(cgstamt) + sum(sgstamt)) as totalgst,sum(surchargeamt) as cess,sum(acessamt) as acess  "
            sql = sql & "  from gstsummary where vchcode in(select vchcode from  tran1 as t where t.t1='Consolidated RCM Payable') " & DateSelection & " group by igstper,cgstper,sgstper,LocalInterState order by (cgstper+sgstper+igstper)"
            Dim rs As ADODB.Recordset
            Dim first_Counter% = 0
            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            first_Counter = 0
            ' AAA starts at 1, so the bar shows the share of rows done including the current one.
            ' With 4 records it shows 25, 50, 75 and then 100.
            AAA = 1
            Do While Not rs.EOF
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                '***** Report Progress Bar Status ******************
                PrgressBar.Value = (AAA / rs.RecordCount) * 100
                AAA = AAA + 1
                colItem(0) = ""
                colItem(1) = ""
                colItem(2) = ""
                colItem(3) = ""
                colItem(4) = ""
                colItem(5) = ""
                colItem(6) = ""
                colItem(7) = ""
                colItem(8) = ""
                colItem(9) = ""
                first_Counter = 0
                ' A LocalInterState of 0 is labelled local, using the combined CGST+SGST rate,
                ' such as " @ 18% (Local)". Any other value is inter-state, labelled with igstper.
                ' There, "Zero Rated" depends on the summed IGST amount being 0, not on the rate.
                If rs.Fields("LocalInterState").Value = 0 Then
                    If rs.Fields("CSgstper").Value = 0 Then
                        colItem(first_Counter) = "Zero Rated (Local)"
                        first_Counter = first_Counter + 1
                    Else
                        colItem(first_Counter) = " @ " & rs.Fields("CSgstper").Value & "% (Local)"
                        first_Counter = first_Counter + 1
                    End If
                Else
                    If rs.Fields("igst").Value = 0 Then
                        colItem(first_Counter) = "Zero Rated (Inter-State)"
                        first_Counter = first_Counter + 1
                    Else
                        colItem(first_Counter) = " @ " & rs.Fields("igstper").Value & "% (Inter-State)"
                        first_Counter = first_Counter + 1
                    End If
                End If

                '' Taxable Amt ''
                If Not IsDBNull(rs.Fields("taxableamt").Value) Then
                    ' Each Throw_Total_Footer slot holds a formatted string. A blank slot is
                    ' seeded with 0, then parsed with CDbl, added to and reformatted. For example,
                    ' "100.00" plus 50.5 gives "150.50". A null sum shows 0.00 and leaves the
                    ' footer unchanged. Slot 0, the Details column, is never totalled.
                    colItem(first_Counter) = funcFormat(rs.Fields("taxableamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                    Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("taxableamt").Value), 2)
                    first_Counter = first_Counter + 1
                Else
                    colItem(first_Counter) = funcFormat(0, 2)
                    first_Counter = first_Counter + 1
                End If

                '' IGST ''
                If Not IsDBNull(rs.Fields("igst").Value) Then
                    colItem(first_Counter) = funcFormat(rs.Fields("igst").Value, 2)
                    If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                    Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("igst").Value), 2)
                    first_Counter = first_Counter + 1
                Else
                    colItem(first_Counter) = funcFormat(0, 2)
                    first_Counter = first_Counter + 1
                End If


                ''CGST''
                If Not IsDBNull(rs.Fields("cgst").Value) Then
                    colItem(first_Counter) = funcFormat(rs.Fields("cgst").Value, 2)
                    If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                    Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("cgst").Value), 2)
                    first_Counter = first_Counter + 1
                Else
                    colItem(first_Counter) = funcFormat(0, 2)
                    first_Counter = first_Counter + 1
                End If

                '' SGST ''
                If Not IsDBNull(rs.Fields("sgst").Value) Then
                    ' This value fills the fourth amount column, whose header is UTSGST or SGST
                    ' depending on Comp_UTState.
                    colItem(first_Counter) = funcFormat(rs.Fields("sgst").Value, 2)
                    If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                    Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("sgst").Value), 2)
                    first_Counter = first_Counter + 1
                Else
                    colItem(first_Counter) = funcFormat(0, 2)
                    first_Counter = first_Counter + 1
                End If

                ''ADDED CESS ''
                If AppGlobals.Comp_EnableCess = True Or GlobalSetting.EnableCess = True Then
                    If Not IsDBNull(rs.Fields("cess").Value) Then
                        colItem(first_Counter) = funcFormat(rs.Fields("cess").Value, 2)
                        If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                        Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("cess").Value), 2)
                        first_Counter = first_Counter + 1
                    Else
                        colItem(first_Counter) = funcFormat(0, 2)
                        first_Counter = first_Counter + 1
                    End If
                End If

                ''ACESS '
                If AppGlobals.Comp_EnableACess = True Or GlobalSetting.EnableAddCess = True Then
                    If Not IsDBNull(rs.Fields("acess").Value) Then
                        colItem(first_Counter) = funcFormat(rs.Fields("acess").Value, 2)
                        If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                        Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("acess").Value), 2)
                        first_Counter = first_Counter + 1
                    Else
                        colItem(first_Counter) = funcFormat(0, 2)
                        first_Counter = first_Counter + 1
                    End If
                End If

                ''Total Tax ''
                If Not IsDBNull(rs.Fields("totalgst").Value) Then
                    ' Total Tax always fills the last column, whose index is known only after the
                    ' optional cess slots have been counted.
                    colItem(first_Counter) = funcFormat(rs.Fields("totalgst").Value, 2)
                    If Len(Trim(Throw_Total_Footer(first_Counter))) = 0 Then Throw_Total_Footer(first_Counter) = 0
                    Throw_Total_Footer(first_Counter) = funcFormat(CDbl(Throw_Total_Footer(first_Counter)) + CDbl(rs.Fields("totalgst").Value), 2)
                    first_Counter = first_Counter + 1
                Else
                    colItem(first_Counter) = funcFormat(0, 2)
                    first_Counter = first_Counter + 1
                End If
                Dim lvtmp As New ListViewItem(colItem)
                If rs.Fields("LocalInterState").Value = 0 Then
                    ' The tag has the form "OutPutRCM2;from;to;rate;flag;". For local rows the
                    ' rate is the combined CGST+SGST rate, and for inter-state rows it is igstper.
                    ' This keeps the tag's rate matched to the rate shown in the row label.
                    lvtmp.Tag = "OutPutRCM2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & rs.Fields("CSgstper").Value & ";" & rs.Fields("LocalInterState").Value & ";"
                Else
                    lvtmp.Tag = "OutPutRCM2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & rs.Fields("igstper").Value & ";" & rs.Fields("LocalInterState").Value & ";"
                End If
                MastList.Items.Add(lvtmp)
                ' MoveNext comes last so an aborted loop exits before consuming a record. The
                ' recordset is closed only after the loop ends, whether it finished or was
                ' aborted.
                rs.MoveNext()
            Loop
            rs.Close()
        End If
        ' This runs on both paths. A finished build also leaves reportAbort True and the progress
        ' bar hidden, and any later code that reads these flags sees the same state as after a
        ' stop request.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
