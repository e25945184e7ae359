' Fills a ListView with a party's sales vouchers: one row per voucher, with its date, number and
' absolute net amount, plus quantity when requested. The filters come in as an ArrayList. Index 0
' is the party name, 1 is a Y/N flag that adds a second master filter taken from index 2, 3 and 4
' are the date range, and 5 is a Y/N flag that adds the quantity and unit columns. Running totals
' build up in Throw_Total_Footer as rows are added. ReportReload and the shared AppGlobals abort
' flags let a second call stop a report that is running instead of rebuilding it.
Imports ADODB
Partial Public Class MixReport

    Public Sub loadonclickPartyiseTransMonthSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim bknewfunctions As GALRAZO.MasterService = AppGlobals.MasterData
        Dim tabRow As Long
        ' When the refresh box is checked and a report has already been started, the call only
        ' raises the abort flags so that the row loop below exits. ReportReload is set to True at
        ' the start of the build branch, so the next checked call ends up here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ReportReload = True : LableHading.Text = "Party Transaction Sales Analysis"
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            initializecontrols(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The column layout depends on ReportFilters(5): "Y" gives five equal columns, "N"
            ' gives three with a wide Amount column, and any other value adds no columns.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Date", 222, HorizontalAlignment.Left) : MastList.Columns.Add("Vch No.", 222, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty.", 222, HorizontalAlignment.Right) : MastList.Columns.Add("Unit", 222, HorizontalAlignment.Left)
                MastList.Columns.Add("Amount", 222, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "N" Then
                MastList.Columns.Add("Date", 150, HorizontalAlignment.Left) : MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 810, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' The array has fifteen slots, but only slots 0 to 6 are reset for each row, and the
            ' whole array becomes the ListViewItem's subitems.
            Dim ItmArr(14) As String
            create_TmpTblrptbrCList("onclickPartyiseTransMonthSaleAnalysis", MastList)

            Dim lvItem As ListViewItem
            Dim SQRY As String, RSSQL As Recordset

            ' The two query forms differ only in the extra condition on tran1.v2, whose code
            ' MasterName2Code looks up from ReportFilters(2).
            If ReportFilters(1) = "N" Then
                SQRY = " SELECT tran1.Dated,sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt,tran1.vchtype,tran1.seriescode,tran1.vchno,tran1.vchcode "
                SQRY = SQRY & " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                SQRY = SQRY & " where tran1.v1=" & bknewfunctions.MasterName2Code(ReportFilters(0), 2, 0) & " and tran2.trantype=1 and tran1.vchtype in (9,3) "
                ' The dates are put straight into the SQL text in the general date format, so the
                ' bounds are inclusive on both ends.
                SQRY = SQRY & " and tran1.dated >= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and tran1.dated <= " & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " "
                SQRY = SQRY & " group by tran1.Dated,tran1.vchtype,tran1.seriescode,tran1.vchno,tran1.vchcode "
                SQRY = SQRY & " order by tran1.dated,tran1.vchno,tran1.vchcode "
            Else
                SQRY = " SELECT tran1.Dated,sum(tran2.v145) as netqty ,sum(tran2.v3) as netamt,tran1.vchtype,tran1.seriescode,tran1.vchno,tran1.vchcode "
                SQRY = SQRY & " FROM Tran2   LEFT JOIN Tran1  ON tran2.vchcode= tran1.vchcode "
                SQRY = SQRY & " where tran1.v1=" & bknewfunctions.MasterName2Code(ReportFilters(0), 2, 0) & " and tran1.v2=" & bknewfunctions.MasterName2Code(ReportFilters(2), 11, 0) & " and tran2.trantype=1 and tran1.vchtype in (9,3) "
                SQRY = SQRY & " and tran1.dated >= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and tran1.dated <= " & FormatDateTime(CDate(ReportFilters(4)), 0, False) & " "
                SQRY = SQRY & " group by tran1.Dated,tran1.vchtype,tran1.seriescode,tran1.vchno,tran1.vchcode "
                SQRY = SQRY & " order by tran1.dated,tran1.vchno,tran1.vchcode "
            End If
            RSSQL = New ADODB.Recordset
            ' The Recordset made on the line above is replaced by the one this call returns.
            RSSQL = QueryExecutor.RunSqlQueryReturn(SQRY, 1)

            Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
            If AppGlobals.Comp_CompanyDateType = TDateTypeBS Then
                Lbl_Header3.Text = "Date From : " & ConvertAdToBs(ReportFilters(3)) & " To : " & ConvertAdToBs(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If


            ' Header 4 is set only when the second master filter was applied, so it names the
            ' filter the query actually used.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If

            tabRow = 1
            Do While RSSQL.EOF = False
                ' The abort flag is checked before each row, so another call can stop the loop
                ' part-way and leave the rows added so far.
                If AppGlobals.reportAbort = True Then Exit Do
                ' The progress value is the share of rows reached so far; with 4 records, the
                ' first row sets it to 1/4*100 = 25.
                PrgressBar.Value = tabRow / RSSQL.RecordCount * 100 : tabRow = tabRow + 1
                ItmArr(0) = "" : ItmArr(1) = "" : ItmArr(2) = "" : ItmArr(3) = "" : ItmArr(4) = "" : ItmArr(5) = "" : ItmArr(6) = ""

                If AppGlobals.Comp_CompanyDateType = TDateTypeBS Then
                    ItmArr(0) = ConvertAdToBs(RSSQL("dated").Value)
                Else
                    ItmArr(0) = Format(RSSQL("dated").Value, "dd-MM-yyyy")
                End If
                ItmArr(1) = Trim(RSSQL("vchno").Value)
                If ReportFilters(5) = "Y" Then
                    ' A negative quantity is shown and totalled as its absolute value. For
                    ' example, -3.456 shows as 3.46, and the footer adds 3.456 before rounding the
                    ' sum to 2 places.
                    If RSSQL("netqty").Value < 0 Then
                        ItmArr(2) = Round((RSSQL("netqty").Value * -1), 2)
                        ' An empty footer slot is set to 0 first, so CDbl does not get an empty
                        ' string on the first row.
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = Round(CDbl(Throw_Total_Footer(2)) + CDbl(RSSQL("netqty").Value * -1), 2)
                    Else
                        ItmArr(2) = Round(RSSQL("netqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = Round(CDbl(Throw_Total_Footer(2)) + CDbl(RSSQL("netqty").Value), 2)
                    End If
                    ' The Unit column always holds the literal text "Unit", not a value from the
                    ' query.
                    ItmArr(3) = "Unit"
                    If RSSQL("netamt").Value < 0 Then
                        ItmArr(4) = Round((RSSQL("netamt").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = Round(CDbl(Throw_Total_Footer(4)) + CDbl(RSSQL("netamt").Value * -1), 2)
                    Else
                        ItmArr(4) = Round(RSSQL("netamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = Round(CDbl(Throw_Total_Footer(4)) + CDbl(RSSQL("netamt").Value), 2)
                    End If
                Else
                    ' Without the quantity columns, the amount goes in column index 2 and its
                    ' total in footer slot 2, matching the three-column layout.
                    If RSSQL("netamt").Value < 0 Then
                        ItmArr(2) = Round((RSSQL("netamt").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = Round(CDbl(Throw_Total_Footer(2)) + CDbl(RSSQL("netamt").Value * -1), 2)
                    Else
                        ItmArr(2) = Round(RSSQL("netamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = Round(CDbl(Throw_Total_Footer(2)) + CDbl(RSSQL("netamt").Value), 2)
                    End If
                End If
                ' The Tag joins vchcode, seriescode and vchtype with semicolons and ends with a
                ' trailing semicolon, so each row carries its voucher keys.
                lvItem = New ListViewItem(ItmArr) : lvItem.Tag = RSSQL("vchcode").Value & ";" & RSSQL("seriescode").Value & ";" & RSSQL("vchtype").Value & ";" : MastList.Items.Add(lvItem)
                RSSQL.MoveNext()
            Loop
            RSSQL.Close()
        End If
        ' Both paths end here: the flags are set, the progress bar is hidden, and DoEvents lets
        ' pending UI messages be processed.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
