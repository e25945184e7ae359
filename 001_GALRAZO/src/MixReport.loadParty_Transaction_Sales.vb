' Fills a ListView with sale vouchers (vchtype 9 or 3) for one account, looked up by name or
' alias, within a date range. Each row shows date, voucher number, quantity and unit, plus amount
' when enabled, and the quantity and amount totals build up in the footer array. If the refresh
' box is checked and a report has already loaded, the call only raises the abort flags and hides
' the progress bar. The row loop calls DoEvents and checks AppGlobals.reportAbort on each pass, so
' another handler can stop it partway.
Partial Public Class MixReport

    'Sale Analysis
    Sub loadParty_Transaction_Sales(ByRef LableHading As System.Windows.Forms.Label, _
                             ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                              ByRef MastList As ListView, _
                              ByRef ReportFilters As ArrayList, _
                              ByRef Throw_Total_Footer() As String, _
                              ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                              ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                              ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                              ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                              ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                              ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                              ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                              ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                              ByRef SelectedMaster() As String, _
                              ByRef RefreshReport As System.Windows.Forms.CheckBox, _
                              ByRef ReportReload As Boolean)
        Dim objRs As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim staticint As Long
        ' Both conditions must hold to skip the rebuild; otherwise ReportReload is set true, so
        ' the next call with the box checked takes this branch and stops any loop still running.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Sale Analysis"

            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

            Call BlankHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                                           Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, _
                                            Throw_Total_Footer)

            Dim Wher As String = ""
            Wher = BuildItemMiscSearchQuery(ReportFilters(7), ReportFilters(8))

            Dim rs As ADODB.Recordset : Dim Mirow() As String : Dim lvi As ListViewItem
            Dim partyCode As String : Dim Sch_Amt As Object

            rs = New ADODB.Recordset

            MastList.Columns.Add("Date", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 320, HorizontalAlignment.Center)
            MastList.Columns.Add("Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 200, HorizontalAlignment.Left)
            ' The same ReportFilters(11) = "Y" test later decides whether Mirow(4) and footer slot
            ' 4 are filled, so the column and its values stay in step.
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Amount", 190, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

            Call showVchListInListViewBox("partySaleTrans", MastList)

            ' Mirow has eleven slots (0 to 10), and ListViewItem turns every element into a
            ' subitem, but only the first four or five have columns.
            ReDim Mirow(10)

            Call BlankHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

            ' ONE and CATEGORY both read their name from ReportFilters(3), and GROUP reads
            ' ReportFilters(2); any other value leaves Lbl_Header4 as BlankHeaderFooter left it.
            If ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "Item : All Items "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(3)
            End If

            If ReportFilters(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
            ElseIf ReportFilters(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            End If

            Dim SQ1 As String

            ' Sums v151 as amt and negated v145 as qty. Because v80 and v4 are in the grouping, a
            ' voucher with lines in two units gives two rows with the same voucher number.
            SQ1 = " select vchcode ,vchno,dated , sum(v151) as amt ,v80,vchtype,seriescode,(select name from master1 as m where m.code=tran2.v80) as pname "
            SQ1 = SQ1 & " ,sum(v145 * -1 ) as qty "
            SQ1 = SQ1 & "  ,(select name from master1 as m where m.code=tran2.v4) as unit"
            SQ1 = SQ1 & " from tran2  "

            SQ1 = SQ1 & " where vchtype in(9,3) and trantype=1  "
            ' Quotes in the account name are doubled before being embedded, so A's becomes 'A''s'
            ' in the SQL; the name may match either name or alias of a mastertype 2 record.
            SQ1 = SQ1 & "  and  vchcode in (select vchcode  " & _
                        "from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "')) and vchtype in(9,3) )  "

            ' The company's date type chooses the conversion, and the upper bound uses the To
            ' variants.
            If AppGlobals.Comp_CompanyDateType = DenDateType Then
                SQ1 = SQ1 & " and dated >=" & ConvertDateForSearch(GetDateTime(ReportFilters(7)), 0, False) & "and dated <= " & ConvertDateForSearch(GetDateTimeTo(ReportFilters(8)), 0, False)
            Else
                SQ1 = SQ1 & " and dated >=" & ConvertDateForSearch(GetEnglishDate(ReportFilters(7)), 0, False) & "and dated <= " & ConvertDateForSearch(GetEnglishDateTo(ReportFilters(8)), 0, False)
            End If
            SQ1 = SQ1 & " group by  vchcode,vchno,dated,vchtype,seriescode,v80,v4 "
            SQ1 = SQ1 & " order by dated,vchno,vchcode "
            SQ1 = SQ1 & " "


            rs = objRs.RunSqlQueryReturn(SQ1, 1)
            partyCode = "" : Sch_Amt = 0
            staticint = 1
            While Not rs.EOF
                Application.DoEvents()
                If AppGlobals.reportAbort = True Then
                    Exit While
                Else
                    ' Progress is the share of rows read: with 4 records the bar shows 25 after
                    ' the first row and 100 after the last.
                    PrgressBar.Value = (staticint / rs.RecordCount) * 100
                    staticint = staticint + 1

                    Mirow(0) = "" : Mirow(1) = "" : Mirow(2) = "" : Mirow(3) = "" : Mirow(4) = "" : Mirow(5) = "" : Mirow(6) = "" : Mirow(7) = "" : Mirow(8) = ""
                    Mirow(9) = ""

                    Mirow(0) = PrintDate(CDate(rs.Fields("dated").Value))
                    Mirow(1) = Trim(rs.Fields("vchno").Value)

                    Mirow(2) = FormatDecimal(rs.Fields("qty").Value, 2)
                    ' Footer slots hold formatted strings, so an empty one is seeded with 0 before
                    ' CDbl. For example, "" plus qty 2.5 gives "2.50", then plus 1.25 gives
                    ' "3.75".
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + CDbl(rs.Fields("qty").Value), 2)

                    Mirow(3) = rs.Fields("unit").Value

                    If ReportFilters(11) = "Y" Then
                        ' For vchtype 3 the amount's sign is flipped in both the row and the
                        ' total, so an amt of -150 shows as 150.00 and adds 150 to the footer.
                        If rs.Fields("vchtype").Value = 3 Then
                            Mirow(4) = FormatDecimal(rs.Fields("amt").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + CDbl(rs.Fields("amt").Value * -1), 2)
                        Else
                            Mirow(4) = FormatDecimal(rs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = FormatDecimal(CDbl(Throw_Total_Footer(4)) + CDbl(rs.Fields("amt").Value), 2)
                        End If
                    End If


                    lvi = New ListViewItem(Mirow)
                    ' Tag packs vchcode, seriescode and vchtype with a trailing semicolon, for
                    ' example "1024;1;9;", so the voucher behind a row can be found later.
                    lvi.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("seriescode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvi)
                    ' MoveNext runs only in the Else branch; an abort leaves the loop before
                    ' moving, and the rows already added stay in the list.
                    rs.MoveNext()
                End If
            End While
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        End If


        ' Runs after either branch, so every call leaves the abort flag set and the progress bar
        ' hidden.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()

    End Sub

End Class
