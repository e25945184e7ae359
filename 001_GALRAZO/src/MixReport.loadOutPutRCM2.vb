' Builds the "Output GST on RCM" report in a ListView, or stops it instead. When Refresh is
' checked and the report was already loaded, it only raises the abort flags. Otherwise it builds
' the columns from the local/inter-state filter and the cess settings, and fills the header
' labels. It then runs one grouped query over GSTSummary, limited to vouchers whose tran1 row has
' t1 'Consolidated RCM Payable'. Each result row is added while per-column totals build up in
' Throw_Total_Footer. Both paths end by setting tmpentercnt and reportAbort and hiding the
' progress bar.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the tax rate, 3
    ''' is the local (0) or inter-state flag.
    ''' </summary>
    Sub loadOutPutRCM2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
                     , ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
           , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
           , ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim GstSettings As ConfigurationInfo.udtGSTInfoConfiguration = AppGlobals.GstInfoSettings
        Dim MainPrgresCounter As Long

        ' The report is not rebuilt on this path. Setting reportAbort stops any fill loop that
        ' checks it after DoEvents.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded means a later call with Refresh checked takes the abort
            ' branch above.
            ReportReload = True
            LableHading.Text = "Output GST on RCM"
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            Call ClearMaster(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchtype", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Taxable Amt ", 150, HorizontalAlignment.Right)
            ' Local gives CGST plus SGST or UTSGST, so a local report has 7 columns before cess.
            ' Inter-state gives one IGST column, so it has 6.
            If Val(ReportFilters.Item(3)) = 0 Then
                MastList.Columns.Add("CGST ", 150, HorizontalAlignment.Right)
                If AppGlobals.Comp_UTState = True Then
                    MastList.Columns.Add("UTSGST", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST", 150, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("IGST ", 150, HorizontalAlignment.Right)
            End If
            ' Each cess column is shown when either the company flag or the GST setting is on. The
            ' same tests are repeated in the row loop, so a value's index matches its column
            ' header.
            If AppGlobals.Comp_EnableCess = True Or GstSettings.EnableCess = True Then
                MastList.Columns.Add("Cess ", 150, HorizontalAlignment.Right)
            End If
            If AppGlobals.Comp_EnableACess = True Or GstSettings.EnableAddCess = True Then
                MastList.Columns.Add("Acess ", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Eleven slots, 0 to 10. At most nine columns are used (5 fixed, 2 tax, 2 cess), so
            ' slot 10 is never written.
            Dim StrArr(10) As String
            LoadGridLayoutMaster("OutPutRCM2", MastList) 'Call Master Layout Settings
            If AppGlobals.Comp_CompanyDateType = Comp_DDMMMYYYY Then
                Lbl_Header2.Text = "Date From : " & Merge_Date(CDate(ReportFilters.Item(0))) & " To : " & Merge_Date(CDate(ReportFilters.Item(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            End If
            ' Rate 18 with a local filter reads " @ 18% (Local)". Rate 0 reads "Zero Rated
            ' (Local)".
            If Val(ReportFilters.Item(3)) = 0 Then
                If Val(ReportFilters.Item(2)) = 0 Then
                    Lbl_Header3.Text = "Zero Rated (Local)"
                Else
                    Lbl_Header3.Text = " @ " & Val(ReportFilters.Item(2)) & "% (Local)"
                End If
            Else
                If Val(ReportFilters.Item(2)) = 0 Then
                    Lbl_Header3.Text = "Zero Rated (Inter-State)"
                Else
                    Lbl_Header3.Text = " @ " & Val(ReportFilters.Item(2)) & "% (Inter-State)"
                End If
            End If

            Dim itemlist As ListViewItem
            ' Both date bounds are inclusive.
            Dim FromDate As String = " and dated >= " & DBDate1(CDate(ReportFilters.Item(0)), 0, False)
            Dim ToDate As String = " and  dated <= " & DBDate1(CDate(ReportFilters.Item(1)), 0, False)
            Dim AddExpression As String = "" & FromDate & ToDate & ""
            Dim sql1 As String

            ' The party name comes from a correlated lookup in master1. Tax amounts are summed
            ' over every GSTSummary line of the voucher.
            sql1 = "select vchcode,dated,vchno,seriescode,vchtype,(select name from master1 where code=GSTSummary.partycode) as pname ,partycode,sum(taxamt) as taxableamt"
            sql1 = sql1 & ",sum(IGSTAmt) as iamt,sum(CGSTAmt) as camt,sum(SGSTAmt) as samt,sum(SurchargeAmt) as cessamt,sum(ACessAmt) as acamt"
            sql1 = sql1 & " from GSTSummary where vchcode in(select vchcode from  tran1 as t where t.t1='Consolidated RCM Payable') "
            sql1 = sql1 & " " & AddExpression & " "

            If Val(ReportFilters.Item(3)) = 0 Then
                ' Local rows match on the combined CGST and SGST percentage, so 9 + 9 matches a
                ' rate filter of 18. The filter values are concatenated into the SQL text as they
                ' stand.
                sql1 = sql1 & " and LocalInterState=" & ReportFilters.Item(3) & " and (cgstper+sgstper)=" & ReportFilters.Item(2) & ""
            Else
                sql1 = sql1 & " and LocalInterState=" & ReportFilters.Item(3) & " and igstper=" & ReportFilters.Item(2) & ""
            End If

            ' Grouping by voucher, series, type, party and number yields one report row per
            ' voucher and party.
            sql1 = sql1 & " group by vchcode,dated,seriescode,vchtype,partycode,vchno"
            sql1 = sql1 & " order by dated,vchno,vchcode"

            Dim RSData As New Recordset
            RSData = QueryExecutor.RunSqlQueryReturn(sql1, 1)
            Try

            Dim ColumnNo As Integer = 0

            ' The counter starts at 1, so with 4 records the bar shows 25, 50, 75 and 100 as each
            ' row is processed.
            MainPrgresCounter = 1
            Do While RSData.EOF = False
                Application.DoEvents()
                ' On abort the loop exits and rows already added stay in the list.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = CInt((MainPrgresCounter / RSData.RecordCount) * 100)
                MainPrgresCounter = MainPrgresCounter + 1

                ' Every slot is blanked on each pass, so positions unused under the current
                ' settings show empty instead of the previous row's values.
                StrArr(0) = ""
                StrArr(1) = ""
                StrArr(2) = ""
                StrArr(3) = ""
                StrArr(4) = ""
                StrArr(5) = ""
                StrArr(6) = ""
                StrArr(7) = ""
                StrArr(8) = ""
                StrArr(9) = ""

                ColumnNo = 0
                If AppGlobals.Comp_CompanyDateType = Comp_DDMMMYYYY Then
                    StrArr(ColumnNo) = Merge_Date(CDate(RSData.Fields("dated").Value))
                Else
                    StrArr(ColumnNo) = Format(RSData.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ColumnNo = ColumnNo + 1
                StrArr(ColumnNo) = MasterData.Vchtype2ShortName(CLng(RSData.Fields("vchtype").Value))
                ColumnNo = ColumnNo + 1
                StrArr(ColumnNo) = Trim(CStr(RSData.Fields("vchno").Value))
                ColumnNo = ColumnNo + 1
                StrArr(ColumnNo) = CStr(RSData.Fields("pname").Value)
                ColumnNo = ColumnNo + 1
                StrArr(ColumnNo) = CalcFormat(CDbl(RSData.Fields("taxableamt").Value), 2)
                ' A blank footer slot is seeded with "0" so CDbl can parse it. The total is
                ' reformatted each row, so "100.00" plus 50.5 becomes CalcFormat(150.5, 2).
                If Len(Trim(Throw_Total_Footer(ColumnNo))) = 0 Then
                    Throw_Total_Footer(ColumnNo) = CStr(0)
                End If
                Throw_Total_Footer(ColumnNo) = CalcFormat(CDbl(Throw_Total_Footer(ColumnNo)) + CDbl(RSData.Fields("taxableamt").Value), 2)
                ColumnNo = ColumnNo + 1

                ' This branch and the cess checks below must follow the same order as the column
                ' headers, or values and totals land under the wrong heading.
                If Val(ReportFilters.Item(3)) = 0 Then
                    StrArr(ColumnNo) = CalcFormat(CDbl(RSData.Fields("camt").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnNo))) = 0 Then
                        Throw_Total_Footer(ColumnNo) = CStr(0)
                    End If
                    Throw_Total_Footer(ColumnNo) = CalcFormat(CDbl(Throw_Total_Footer(ColumnNo)) + CDbl(RSData.Fields("camt").Value), 2)
                    ColumnNo = ColumnNo + 1

                    StrArr(ColumnNo) = CalcFormat(CDbl(RSData.Fields("samt").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnNo))) = 0 Then
                        Throw_Total_Footer(ColumnNo) = CStr(0)
                    End If
                    Throw_Total_Footer(ColumnNo) = CalcFormat(CDbl(Throw_Total_Footer(ColumnNo)) + CDbl(RSData.Fields("samt").Value), 2)
                    ColumnNo = ColumnNo + 1
                Else
                    StrArr(ColumnNo) = CalcFormat(CDbl(RSData.Fields("iamt").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnNo))) = 0 Then
                        Throw_Total_Footer(ColumnNo) = CStr(0)
                    End If
                    Throw_Total_Footer(ColumnNo) = CalcFormat(CDbl(Throw_Total_Footer(ColumnNo)) + CDbl(RSData.Fields("iamt").Value), 2)
                    ColumnNo = ColumnNo + 1
                End If
                If AppGlobals.Comp_EnableCess = True Or GstSettings.EnableCess = True Then
                    StrArr(ColumnNo) = CalcFormat(CDbl(RSData.Fields("cessamt").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnNo))) = 0 Then
                        Throw_Total_Footer(ColumnNo) = CStr(0)
                    End If
                    Throw_Total_Footer(ColumnNo) = CalcFormat(CDbl(Throw_Total_Footer(ColumnNo)) + CDbl(RSData.Fields("cessamt").Value), 2)
                    ColumnNo = ColumnNo + 1
                End If
                If AppGlobals.Comp_EnableACess = True Or GstSettings.EnableAddCess = True Then
                    StrArr(ColumnNo) = CalcFormat(CDbl(RSData.Fields("acamt").Value), 2)
                    If Len(Trim(Throw_Total_Footer(ColumnNo))) = 0 Then
                        Throw_Total_Footer(ColumnNo) = CStr(0)
                    End If
                    Throw_Total_Footer(ColumnNo) = CalcFormat(CDbl(Throw_Total_Footer(ColumnNo)) + CDbl(RSData.Fields("acamt").Value), 2)
                    ColumnNo = ColumnNo + 1
                End If

                ' The row's text always comes from StrArr here. Throw_Total_Footer holds only the
                ' running totals and is not added as a row.
                itemlist = New ListViewItem(StrArr)
                ' The Tag packs vchcode, vchtype and seriescode separated by semicolons, with a
                ' trailing semicolon.
                itemlist.Tag = RSData.Fields("vchcode").Value & ";" & RSData.Fields("vchtype").Value & ";" & RSData.Fields("seriescode").Value & ";"
                MastList.Items.Add(itemlist)
                RSData.MoveNext()
            Loop
            Finally
                ' The recordset is closed whether the loop ends normally, is aborted or throws
                ' during a field conversion.
                If RSData.State <> ObjectStateEnum.adStateClosed Then RSData.Close()
            End Try
        End If

        ' Both branches reach this point, so reportAbort is left True after every call and the
        ' progress bar is always hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
