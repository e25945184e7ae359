' Builds a summary of issue and receipt vouchers into a ListView, with one row per party, item and
' unit, and keeps running column totals in the caller's footer array. LoadNRGPsummaryDeliver takes
' one of two paths. If the report is already flagged for reload, it only raises abort flags.
' Otherwise it rebuilds the columns, composes one grouped SQL query from the ReportFilters list,
' and walks the returned ADODB recordset row by row. For each row it compares the issued and
' received sums and puts the outstanding balance in either the receivable or the issuable column.
' The module-level flags reportAbort and tmpentercnt and the ByRef ReportReload link successive
' calls, and both paths end by hiding the progress bar.
Imports System.Data.SQLite
Imports ADODB
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account mode (ONE, ALL, GROUP, SELECTED or
    ''' CATEGORY), 1 is shown as the group label, 2 is the account or category name resolved to
    ''' codes, 3 the series name, 4 and 5 the from and to dates, 6 a master1 column for the party
    ''' name, and 7 is "Y" to include amount columns. Throw_Total_Footer is indexed by column
    ''' position and holds totals as numeric strings.
    ''' </summary>
    Public Sub LoadNRGPsummaryDeliver(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const comp_CompanyDateType_1 As String = CompanyDateTypeAD
        Dim ReportRowCounter As Long
        ' When a refresh is checked and an earlier call has already set ReportReload, only the
        ' abort flags are raised and the list is left as it is; the shared tail below still runs.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport checked takes the
            ' abort branch instead of rebuilding.
            ReportReload = True
            LableHading.Text = "NRGP Summary"


            MastList.Items.Clear()
            MastList.Columns.Clear()

            MastList.Refresh()

            CLEARREPORTAMOUNT(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Party Name", 280, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 280, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Issued Qty.", 100, HorizontalAlignment.Right)
            ' The two amount columns exist only when filter 7 is "Y". The row loop advances its
            ' column index for them under the same test, so headers and cells stay aligned.
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Issued Amt", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Received Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Received Amt", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Receivable Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Issuable Qty.", 120, HorizontalAlignment.Right)

            LVLayout(MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            UnlockLayout("NRGPSummaryDeliver", MastList)

            ' VB sizes the array with an upper bound of Columns.Count, which leaves one spare slot
            ' beyond the last column.
            Dim ROWARRAY(MastList.Columns.Count) As String
            Dim LvItem As ListViewItem
            Dim sub_Form_Position As Integer
            Dim i As Object
            ' Sentinel that no party code is expected to match, so the first row always shows its
            ' party name.
            Dim LCode As Long = -99999999
            Dim rsPoint As ADODB.Recordset
            Dim sql As String
            Dim qty As Double
            Dim Difference As Double
            Dim Q1ty As Double

            MastList.BeginUpdate()
            sub_Form_Position = 0

            ' Filter 6 is pasted into the SQL as a master1 column name, so it chooses which master
            ' field is shown as the party name.
            sql = "select mastercode1,(select " & ReportFilters(6) & " from master1 where code = v80) as pname"
            sql &= ",(select name from master1 as m where m.code = tran2.mastercode1) as Iname"

            sql &= ",(select name from master1 as m where m.code=tran2.v4) as unit,v80 "

            ' Each correlated subquery sums every tran2 line with the same party (v80) and item as
            ' the group row. It counts only vouchers whose tran1 header has matissrectype 5 and
            ' whose date falls in the range. The vchtype 11 sums (qty, amt) feed the issued
            ' columns and the vchtype 4 sums (delqty, delamt) feed the received columns; v145 is
            ' summed as quantity and v151 as amount.
            sql &= ",(select sum(v145) from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchtype = 11 and t.trantype = 1 and t.vchcode in (select vchcode from tran1 where matissrectype = 5)  and dated >= " & FormatDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(5)), 0, False) & " ) as qty "
            sql &= ",(select sum(v151) from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchtype = 11 and t.trantype = 1 and t.vchcode in (select vchcode from tran1 where matissrectype = 5)  and dated >= " & FormatDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(5)), 0, False) & ") as amt "

            sql &= ",(select sum(v145) from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchtype = 4 and t.trantype = 1 and t.vchcode in (select vchcode from tran1 where matissrectype = 5)  and dated >= " & FormatDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(5)), 0, False) & " ) as delqty "
            sql &= ",(select sum(v151) from tran2 as t  where  t.v80=tran2.v80 and t.mastercode1 = tran2.mastercode1 and t.vchtype = 4 and t.trantype = 1 and t.vchcode in (select vchcode from tran1 where matissrectype = 5)  and dated >= " & FormatDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(5)), 0, False) & ") as delamt "

            ' The outer query only decides which party, item and unit groups appear. The account,
            ' series and date filters added below narrow it, but the subquery sums above do not
            ' apply the account or series filters.
            sql &= " from tran2 where trantype=1 and vchcode in(select vchcode from tran1 as t where t.matissrectype=5 and t.vchtype in (4,11))"

            ' Each mode limits vouchers by the v1 account on the tran1 header: one account code,
            ' every account, the codes from cnvstrMultyAccId followed by -1, the module-level
            ' TempSelectedAccount list, or the accounts listed in mastercategory for the category.
            ' Any other mode adds no account filter.
            If ReportFilters(0) = "ONE" Then
                sql = sql & " and vchcode in (select vchcode from tran1 where vchtype in (4,11) and v1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
                sql = sql & ")"

            ElseIf ReportFilters(0) = "ALL" Then
                sql = sql & " and vchcode in (select vchcode from tran1 where vchtype in (4,11) "
                sql = sql & ")"

            ElseIf ReportFilters(0) = "GROUP" Then
                sql = sql & " and vchcode in (select vchcode from tran1 where vchtype in (4,11) and  v1 in (" & cnvstrMultyAccId(ReportFilters(2), False) & "-1)"
                sql = sql & ")"

            ElseIf ReportFilters(0) = "SELECTED" Then
                sql = sql & " and vchcode in (select vchcode from tran1 where vchtype in (4,11) and  v1 in (" & TempSelectedAccount & ")"
                sql = sql & ")"

            ElseIf ReportFilters(0) = "CATEGORY" Then
                sql = sql & " and vchcode in (select vchcode from tran1 where vchtype in (4,11) and  v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & " )"
                sql = sql & ")"
            End If
            ' "--All Series--" leaves the series open; any other name is turned into a seriescode.
            If ReportFilters(3) = "--All Series--" Then
                sql = sql & ""
            Else
                sql = sql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & "  "
            End If

            sql = sql & " and dated >= " & FormatDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(5)), 0, False) & "  "
            ' Because groups also split by unit, one item can take several rows if it was entered
            ' with different units. Ordering by v80 keeps each party's rows together, and the
            ' party-name blanking in the loop depends on that.
            sql = sql & "   group by  mastercode1  ,v4 , v80 "

            sql = sql & "  order by v80 , mastercode1"

            CLEARREPORTAMOUNT(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If

            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

            ' The date range is shown through NepaliDate when Comp_CompanyDateType equals the
            ' constant captured above; otherwise it is shown as dd-MM-yyyy.
            If Comp_CompanyDateType = comp_CompanyDateType_1 Then
                Lbl_Header5.Text = "From : " & NepaliDate(ReportFilters(4)) & " To : " & NepaliDate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            Difference = 0


            rsPoint = New ADODB.Recordset
            rsPoint = QueryExecutor.RunSqlQueryReturn(sql, 1)
            ReportRowCounter = 1
            Do While rsPoint.EOF = False

                ' The loop stops at the first row it examines after reportAbort is True; this
                ' method itself only ever sets the flag to True.
                If reportAbort = True Then Exit Do
                ' Progress is the 1-based row number divided by RecordCount, as a percentage; with
                ' 4 records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = CInt(ReportRowCounter / rsPoint.RecordCount * 100)
                ReportRowCounter = ReportRowCounter + 1
                ' Clearing every slot keeps the previous row's values out of columns whose sum is
                ' null.
                For i = 0 To MastList.Columns.Count - 1
                    ROWARRAY(i) = ""
                Next

                sub_Form_Position = 0
                qty = 0
                Q1ty = 0

                ' The party name is written only when v80 differs from the previous row. For
                ' consecutive parties A, A, B the name appears on rows one and three, and row two
                ' gets an empty cell.
                If LCode <> rsPoint.Fields("V80").Value Then
                    ROWARRAY(sub_Form_Position) = rsPoint.Fields("pname").Value
                    sub_Form_Position = sub_Form_Position + 1
                Else
                    ROWARRAY(sub_Form_Position) = ""
                    sub_Form_Position = sub_Form_Position + 1
                End If

                LCode = rsPoint.Fields("V80").Value
                ROWARRAY(sub_Form_Position) = rsPoint.Fields("Iname").Value
                sub_Form_Position = sub_Form_Position + 1

                ROWARRAY(sub_Form_Position) = rsPoint.Fields("unit").Value
                sub_Form_Position = sub_Form_Position + 1

                ' Negative sums are shown and totalled as positive values. A null sum leaves the
                ' cell empty and qty at 0, but the index still advances so later columns keep
                ' their place.
                If IsDBNull(rsPoint.Fields("qty").Value) = False Then
                    If rsPoint.Fields("qty").Value < 0 Then
                        ROWARRAY(sub_Form_Position) = RoundValue(rsPoint.Fields("qty").Value * -1, 2)
                        ' An empty footer slot is seeded with 0 before the first addition, because
                        ' CDbl of an empty string throws.
                        If Len(Trim(Throw_Total_Footer(sub_Form_Position))) = 0 Then Throw_Total_Footer(sub_Form_Position) = 0
                        Throw_Total_Footer(sub_Form_Position) = RoundValue(CDbl(Throw_Total_Footer(sub_Form_Position)) + CDbl(rsPoint.Fields("qty").Value * -1), 2)
                        qty = rsPoint.Fields("qty").Value * -1
                    Else
                        ROWARRAY(sub_Form_Position) = RoundValue(rsPoint.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(sub_Form_Position))) = 0 Then Throw_Total_Footer(sub_Form_Position) = 0
                        Throw_Total_Footer(sub_Form_Position) = RoundValue(CDbl(Throw_Total_Footer(sub_Form_Position)) + CDbl(rsPoint.Fields("qty").Value), 2)
                        qty = rsPoint.Fields("qty").Value
                    End If
                End If
                sub_Form_Position = sub_Form_Position + 1

                ' Amount cells are totalled with their sign as stored, unlike the quantity
                ' columns.
                If ReportFilters.Item(7) = "Y" Then
                    If IsDBNull(rsPoint.Fields("amt").Value) = False Then
                        ROWARRAY(sub_Form_Position) = RoundValue(rsPoint.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(sub_Form_Position))) = 0 Then Throw_Total_Footer(sub_Form_Position) = 0
                        Throw_Total_Footer(sub_Form_Position) = RoundValue(CDbl(Throw_Total_Footer(sub_Form_Position)) + CDbl(rsPoint.Fields("amt").Value), 2)
                    End If
                    sub_Form_Position = sub_Form_Position + 1
                End If

                If IsDBNull(rsPoint.Fields("delqty").Value) = False Then
                    If rsPoint.Fields("delqty").Value < 0 Then
                        ROWARRAY(sub_Form_Position) = RoundValue(rsPoint.Fields("delqty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(sub_Form_Position))) = 0 Then Throw_Total_Footer(sub_Form_Position) = 0
                        Throw_Total_Footer(sub_Form_Position) = RoundValue(CDbl(Throw_Total_Footer(sub_Form_Position)) + CDbl(rsPoint.Fields("delqty").Value * -1), 2)
                        Q1ty = rsPoint.Fields("delqty").Value * -1
                    Else
                        ROWARRAY(sub_Form_Position) = RoundValue(rsPoint.Fields("delqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(sub_Form_Position))) = 0 Then Throw_Total_Footer(sub_Form_Position) = 0
                        Throw_Total_Footer(sub_Form_Position) = RoundValue(CDbl(Throw_Total_Footer(sub_Form_Position)) + CDbl(rsPoint.Fields("delqty").Value), 2)
                        Q1ty = rsPoint.Fields("delqty").Value
                    End If
                End If
                sub_Form_Position = sub_Form_Position + 1

                If ReportFilters.Item(7) = "Y" Then
                    If IsDBNull(rsPoint.Fields("delamt").Value) = False Then
                        ROWARRAY(sub_Form_Position) = RoundValue(rsPoint.Fields("delamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(sub_Form_Position))) = 0 Then Throw_Total_Footer(sub_Form_Position) = 0
                        Throw_Total_Footer(sub_Form_Position) = RoundValue(CDbl(Throw_Total_Footer(sub_Form_Position)) + CDbl(rsPoint.Fields("delamt").Value), 2)
                    End If
                    sub_Form_Position = sub_Form_Position + 1
                End If

                ' The outstanding balance is the absolute difference between issued (qty) and
                ' received (Q1ty). Issued 10 and received 4 gives 6 under Receivable with Issuable
                ' blank; issued 3 and received 5 gives 2 under Issuable; equal quantities put 0
                ' under Receivable.
                Difference = RoundValue(qty - Q1ty, 2)

                If Difference < 0 Then Difference = Difference * -1

                If Q1ty <= qty Then
                    ROWARRAY(sub_Form_Position) = RoundValue(Difference, 2)
                    sub_Form_Position = sub_Form_Position + 1

                    ROWARRAY(sub_Form_Position) = ""
                    sub_Form_Position = sub_Form_Position + 1
                ElseIf Q1ty > qty Then
                    ROWARRAY(sub_Form_Position) = ""
                    sub_Form_Position = sub_Form_Position + 1
                    ROWARRAY(sub_Form_Position) = RoundValue(Difference, 2)
                    sub_Form_Position = sub_Form_Position + 1
                End If
                ' AddDataToListView receives the filled row together with the item code
                ' mastercode1.
                AddDataToListView(MastList, ROWARRAY, 0, 1, 1, 1, rsPoint.Fields("masterCode1").Value)

                ' The Tag begins with a separator and joins the item name, party name and filters
                ' 3 to 7 with semicolons.
                LvItem = New ListViewItem(ROWARRAY)
                LvItem.Tag = ";" & rsPoint.Fields("Iname").Value & ";" & rsPoint.Fields("pname").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7)
                MastList.Items.Add(LvItem)

                rsPoint.MoveNext()
            Loop
            rsPoint.Close()

        End If
        ' Both branches reach this point: it ends list updating, sets reportAbort and tmpentercnt
        ' to True and hides the progress bar, so a finished run and an aborted run leave the same
        ' flags.
        MastList.EndUpdate()
        reportAbort = True
        tmpentercnt = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
