' Builds the NRGP Summary grid, which compares voucher lines of one item and one account against
' the matching line of the other voucher type and shows what remains receivable or issuable. The
' ListView columns are rebuilt first. A single UNION ALL query is then built from ReportFilters,
' the header labels are filled, and each returned row is written into RowValues in column order.
' Quantity and amount totals build up in Throw_Total_Footer under the same column index.
' ReportReload works as a latch with the RefreshReport checkbox: a normal run sets it, and a later
' call with the box checked only resets the progress state. AppGlobals.reportAbort is polled
' before each row.
Imports ADODB
Partial Public Class ChallanRepModule

    Sub loadNRGPSummary_onEnter(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const DateTypeCustom As String = CompanyDateTypeAD
        Dim ReportRowNo As Long
        ' With the refresh box checked after an earlier load (ReportReload already True), the grid
        ' keeps its rows and only the abort and progress flags are reset; the shared closing steps
        ' at the bottom then run as well.
        If (RefreshReport.Checked And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the latch before loading means the next call made with RefreshReport checked
            ' takes the skip branch above.
            ReportReload = True
            LableHading.Text = "NRGP Summary"
            Dim Discriptioncode, seriescode As String
            Dim cntntry As Integer
            Dim nliststv As ListViewItem
            Dim RowValues() As String

            Dim TempCalsum As Double
            Dim pfilter As String
            Dim rs As ADODB.Recordset
            Dim cnt1 As Long
            Dim cntnt As Object

            ' Both variables are declared As String, so they hold the texts "11" and "4"; each is
            ' passed with the series name in the query branch whose vchtype filter has the same
            ' value.
            Discriptioncode = 11
            seriescode = "4"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call killFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 280, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 280, HorizontalAlignment.Left)
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Issued Qty.", 100, HorizontalAlignment.Right)
            ' Amount columns exist only when ReportFilters(7) is "Y". The row loop steps its
            ' column index past them under the same test, so the two places must change together
            ' or values land under the wrong headings.
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Issued Amt", 120, HorizontalAlignment.Right)

            MastList.Columns.Add("Received Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then MastList.Columns.Add("Received Amt", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Receivable Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Issuable Qty.", 120, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call StoreGridToDataTable("NRGPSummaryOnEnter", MastList)

            ' ReDim gives an upper bound of Columns.Count, one slot more than there are columns;
            ' only the first Columns.Count slots are blanked for each row.
            ReDim RowValues(MastList.Columns.Count)

            cntntry = 0
            TempCalsum = 0

            ' The first UNION branch takes tran2 lines of vouchers whose tran1 row has vchtype 4
            ' and matissrectype 5; pname is read from the master1 column named by ReportFilters(6)
            ' for the voucher's v1 code.
            pfilter = " select * from ( select dated,vchcode,vchtype,vchno,mastercode1,seriescode,(select " & ReportFilters(6) & " from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as pname"
            pfilter = pfilter & ",(select name from master1 as m where m.code = tran2.mastercode1) as Iname,(select name from master1 where code =tran2.mastercode2) as mcname"
            pfilter = pfilter & ",(select name from master1 as m where m.code=tran2.v4) as unit "
            ' For these rows qty and amt come from a tran2 line of vchtype 11 with the same v80,
            ' mastercode1 and vchcode inside the date range, while the row's own v145 and v151
            ' become delqty and delamt.
            pfilter = pfilter & ",(select v145 from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchcode = tran2.vchcode and t.vchtype = 11 and t.trantype = 1  and dated >= " & funir(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & funir(CDate(ReportFilters(5)), 0, False) & "  ) as qty "

            pfilter = pfilter & ",(select v151 from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchcode = tran2.vchcode and t.vchtype = 11 and t.trantype = 1  and dated >= " & funir(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & funir(CDate(ReportFilters(5)), 0, False) & "  ) as amt "

            pfilter = pfilter & ", v145 as delqty ,v151 as delamt "
            pfilter = pfilter & ",(select matissrectype from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype = 4) as mtissrecty,(select t18 from master1 where code=tran2.mastercode1) as MobileNo"
            pfilter = pfilter & " from tran2 where trantype=1 and vchcode in(select vchcode from tran1 as t where t.matissrectype=5 and t.vchtype = 4 )"
            ' Each branch is limited to the account code returned for ReportFilters(2) and the
            ' item code returned for ReportFilters(1).
            pfilter = pfilter & " and vchcode in (select vchcode from tran1 where vchtype = 4 and v1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "))"
            pfilter = pfilter & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            ' "--All Series--" adds no series clause; any other name is resolved to a code and
            ' compared with seriescode.
            If ReportFilters(3) = "--All Series--" Then
                pfilter = pfilter & ""
            Else
                pfilter = pfilter & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), seriescode) & "  "
            End If
            pfilter = pfilter & " and dated >= " & funir(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & funir(CDate(ReportFilters(5)), 0, False) & "  "

            pfilter = pfilter & " Union All "

            ' The second branch mirrors the first with the roles swapped: vchtype 11 lines give
            ' their own v145/v151 as qty/amt, and the matching vchtype 4 line gives delqty/delamt.
            pfilter = pfilter & " select dated,vchcode,vchtype,vchno,mastercode1,seriescode,(select " & ReportFilters(6) & " from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as pname"
            pfilter = pfilter & ",(select name from master1 as m where m.code = tran2.mastercode1) as Iname,(select name from master1 where code =tran2.mastercode2) as mcname"
            pfilter = pfilter & ",(select name from master1 as m where m.code=tran2.v4) as unit "


            pfilter = pfilter & ",v145 as qty , v151 as amt "

            pfilter = pfilter & ",(select v145 from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchcode = tran2.vchcode and t.vchtype = 4 and t.trantype = 1  and dated >= " & funir(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & funir(CDate(ReportFilters(5)), 0, False) & "   ) as delqty "

            pfilter = pfilter & ",(select v151 from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchcode = tran2.vchcode and t.vchtype = 4 and t.trantype = 1  and dated >= " & funir(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & funir(CDate(ReportFilters(5)), 0, False) & "  ) as delamt "


            pfilter = pfilter & ",(select matissrectype from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype = 11) as mtissrecty,(select t18 from master1 where code=tran2.mastercode1) as MobileNo"
            pfilter = pfilter & " from tran2 where trantype=1 and vchcode in(select vchcode from tran1 as t where t.matissrectype=5 and t.vchtype = 11 )"
            pfilter = pfilter & " and vchcode in (select vchcode from tran1 where vchtype = 11 and v1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "))"
            pfilter = pfilter & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(1), 6, 0)
            If ReportFilters(3) = "--All Series--" Then
                pfilter = pfilter & ""
            Else
                pfilter = pfilter & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), Discriptioncode) & "  "
            End If

            pfilter = pfilter & " and dated >= " & funir(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & funir(CDate(ReportFilters(5)), 0, False) & "  "

            ' The union is wrapped as a derived table so that one ORDER BY sorts the rows of both
            ' branches together by date, voucher number and voucher code.
            pfilter = pfilter & " ) as v order by dated,vchno,vchcode"
            Call killFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            Lbl_Header3.Text = "Series Name : " & ReportFilters(3)
            ' Dates go through formatDate only when the company date type equals
            ' CompanyDateTypeAD; otherwise the fixed dd-MM-yyyy pattern is used, and rows below
            ' follow the same choice.
            If AppGlobals.Comp_CompanyDateType = DateTypeCustom Then
                Lbl_Header5.Text = "From : " & formatDate(CDate(ReportFilters(4))) & " To : " & formatDate(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(pfilter, 1)
            ReportRowNo = 1
            ' reportAbort is checked before each row, and this method leaves it True on exit, so
            ' it must be False when the loop starts for any row to be read.
            Do While Not rs.EOF
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Progress is the share of rows reached: for example, row 1 of 4 gives 25.
                PrgressBar.Value = (ReportRowNo / rs.RecordCount) * 100
                ReportRowNo += 1

                ' pqty and dqty restart at 0 for each row, so a NULL qty or delqty counts as 0 in
                ' the balance below.
                Dim pqty As Double = 0
                Dim dqty As Double = 0
                ' Blanking every visible slot keeps values of the previous row out of cells this
                ' row leaves empty.
                For cntnt = 0 To MastList.Columns.Count - 1
                    RowValues(cntnt) = ""
                Next
                If AppGlobals.Comp_CompanyDateType = DateTypeCustom Then
                    RowValues(0) = formatDate(rs.Fields("dated").Value)
                Else
                    RowValues(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                RowValues(1) = Trim(rs.Fields("vchno").Value)
                RowValues(2) = If(IsDBNull(rs.Fields("pname").Value), "", rs.Fields("pname").Value)
                ' cntntry follows the order in which the columns were added, and it indexes both
                ' RowValues and Throw_Total_Footer, so each total sits under its own column.
                cntntry = 3
                RowValues(cntntry) = If(IsDBNull(rs.Fields("Iname").Value), "", rs.Fields("Iname").Value)
                cntntry += 1
                RowValues(cntntry) = If(IsDBNull(rs.Fields("mcname").Value), "", rs.Fields("mcname").Value)
                cntntry += 1
                RowValues(cntntry) = If(IsDBNull(rs.Fields("unit").Value), "", rs.Fields("unit").Value)
                cntntry += 1

                ' A negative quantity is shown, totalled and kept in pqty as a positive number, so
                ' pqty is the magnitude of qty.
                If IsDBNull(rs.Fields("qty").Value) = False Then
                    If rs.Fields("qty").Value < 0 Then
                        RowValues(cntntry) = gcn(rs.Fields("qty").Value * -1, 2)
                        ' A blank total slot is set to 0 first because CDbl cannot convert an
                        ' empty string.
                        If Len(Trim(Throw_Total_Footer(cntntry))) = 0 Then Throw_Total_Footer(cntntry) = 0
                        Throw_Total_Footer(cntntry) = gcn(CDbl(Throw_Total_Footer(cntntry)) + CDbl(rs.Fields("qty").Value * -1), 2)
                        pqty = rs.Fields("qty").Value * -1
                    Else
                        RowValues(cntntry) = gcn(rs.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntntry))) = 0 Then Throw_Total_Footer(cntntry) = 0
                        Throw_Total_Footer(cntntry) = gcn(CDbl(Throw_Total_Footer(cntntry)) + CDbl(rs.Fields("qty").Value), 2)
                        pqty = rs.Fields("qty").Value
                    End If
                End If
                ' The index moves on even when qty is NULL, which leaves that cell blank.
                cntntry += 1

                If ReportFilters(7) = "Y" Then
                    If IsDBNull(rs.Fields("amt").Value) = False Then
                        RowValues(cntntry) = gcn(rs.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntntry))) = 0 Then Throw_Total_Footer(cntntry) = 0
                        Throw_Total_Footer(cntntry) = gcn(CDbl(Throw_Total_Footer(cntntry)) + CDbl(rs.Fields("amt").Value), 2)
                    End If
                    cntntry += 1
                End If


                ' delqty gets the same sign handling, so dqty is its magnitude.
                If IsDBNull(rs.Fields("delqty").Value) = False Then
                    If rs.Fields("delqty").Value < 0 Then
                        RowValues(cntntry) = gcn(rs.Fields("delqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(cntntry))) = 0 Then Throw_Total_Footer(cntntry) = 0
                        Throw_Total_Footer(cntntry) = gcn(CDbl(Throw_Total_Footer(cntntry)) + CDbl(rs.Fields("delqty").Value * -1), 2)
                        dqty = rs.Fields("delqty").Value * -1
                    Else
                        RowValues(cntntry) = gcn(rs.Fields("delqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntntry))) = 0 Then Throw_Total_Footer(cntntry) = 0
                        Throw_Total_Footer(cntntry) = gcn(CDbl(Throw_Total_Footer(cntntry)) + CDbl(rs.Fields("delqty").Value), 2)
                        dqty = rs.Fields("delqty").Value
                    End If
                End If
                cntntry += 1

                If ReportFilters(7) = "Y" Then
                    If IsDBNull(rs.Fields("delamt").Value) = False Then
                        RowValues(cntntry) = gcn(rs.Fields("delamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntntry))) = 0 Then Throw_Total_Footer(cntntry) = 0
                        Throw_Total_Footer(cntntry) = gcn(CDbl(Throw_Total_Footer(cntntry)) + CDbl(rs.Fields("delamt").Value), 2)
                    End If
                    cntntry += 1
                End If

                ' TempCalsum is the absolute difference between the two magnitudes.
                TempCalsum = gcn(pqty - dqty, 2)
                If TempCalsum < 0 Then
                    TempCalsum *= -1
                End If
                ' The balance goes under Receivable when dqty is not above pqty, otherwise under
                ' Issuable, and the other cell stays blank. For example, qty -10 and delqty 4 give
                ' 6 under Receivable, while delqty 12 instead gives 2 under Issuable.
                If dqty <= pqty Then
                    RowValues(cntntry) = gcn(TempCalsum, 2)
                    cntntry += 1
                    RowValues(cntntry) = ""
                    cntntry += 1
                ElseIf dqty > pqty Then
                    RowValues(cntntry) = ""
                    cntntry += 1
                    RowValues(cntntry) = gcn(TempCalsum, 2)
                    cntntry += 1
                End If

                nliststv = New ListViewItem(RowValues)
                ' The Tag packs vchcode, seriescode and vchtype separated by semicolons.
                nliststv.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("seriescode").Value & ";" & rs.Fields("vchtype").Value
                MastList.Items.Add(nliststv)

                rs.MoveNext()
            Loop
            rs.Close()
        End If
        ' These lines run after both branches, so after every call reportAbort and tmpentercnt are
        ' True and the progress bar is hidden.
        AppGlobals.reportAbort = True
        AppGlobals.tmpentercnt = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
