' Fills a grid-style ListView with an audit trail of voucher entries for the chosen date range and
' entry kind (added, modified, regenerated, deleted, cancelled or all). One query reads the
' matching checklist rows. For each row a second query reads that voucher's item lines, and each
' line becomes a grid row. Only the first line of a voucher change shows the entry columns
' (computer, user, time, action and voucher details). Later lines of the same change show only
' item columns. The shared AppGlobals flags tmpentercnt and reportAbort are set True when the
' method ends, and reportAbort also stops the row loop early.
Partial Public Class MixReport

    ''' <summary>
    ''' Rebuilds the columns, header labels and rows of MastList from the checklist table.
    ''' ReportFilters(0) is the entry-kind text, and ReportFilters(1) and ReportFilters(2) are the
    ''' from and to dates. ReportReload is set True here, so a later call with RefreshReport ticked
    ''' skips the reload.
    ''' </summary>
    Public Sub loadAuditTrailRep(ByRef LableHading As Windows.Forms.Label, _
                         ByRef PrgressBar As Windows.Forms.ProgressBar, _
                         ByRef MastList As Windows.Forms.ListView, _
                         ByRef ReportFilters As ArrayList, _
                         ByRef Throw_Total_Footer As String(), _
                         ByRef Lbl_Header2 As Windows.Forms.Label, _
                         ByRef Lbl_Header3 As Windows.Forms.Label, _
                         ByRef Lbl_Header4 As Windows.Forms.Label, _
                         ByRef Lbl_Header5 As Windows.Forms.Label, _
                         ByRef Lbl_Footer1 As Windows.Forms.Label, _
                         ByRef Lbl_Footer2 As Windows.Forms.Label, _
                         ByRef Lbl_Footer3 As Windows.Forms.Label, _
                         ByRef Lbl_Footer4 As Windows.Forms.Label, _
                         ByRef SelectedMaster As String(), _
                         ByRef RefreshReport As Windows.Forms.CheckBox, _
                         ByRef ReportReload As Boolean)
        Dim srno As Long
        Dim MastItem As Windows.Forms.ListViewItem
        Dim str() As String
        Dim rsmast As ADODB.Recordset

        Dim vchcode As Object
        Dim EntryDate As String
        Dim SQLQuery As String

        ' When the refresh box is ticked and a report was already loaded, no query runs. The
        ' method only sets the end-of-report flags, so the grid keeps its current rows.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Marking the report as loaded makes the next call with RefreshReport checked take the
            ' short path above.
            ReportReload = True
            LableHading.Text = "Inventory Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Header and footer labels are reset before the new header text is written, so no text
            ' from a previous report remains.
            initializeStockHeaderandFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The sixteen columns added here match str(0) to str(15) in order, so a change to
            ' column order must also change every str index below.
            MastList.Columns.Add("Computer Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Series", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Item Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Org. Vch. Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Final Vch. Amt.", 150, HorizontalAlignment.Right)

            ' Under the alternate company date type the dates go through DisplayDate, otherwise
            ' they use the fixed dd-MM-yyyy format.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header2.Text = "Date From : " & DisplayDate(CDate(ReportFilters.Item(1))) & " To : " & DisplayDate(CDate(ReportFilters.Item(2)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' These starting values make the first checklist row count as a new voucher, so its
            ' first item line gets the full entry columns.
            vchcode = 0
            EntryDate = ""
            ' str has 21 slots (0 to 20). Only 0 to 15 are filled, matching the sixteen columns.
            ReDim str(20)

            ' Called after the columns exist, under the report key "AuditTrailRep".
            GetListviewSettings("AuditTrailRep", MastList)

            ' Each entry kind maps to a checklist method value: Added is 1, Modified is 2,
            ' Regenerated is 3, Deleted is 4 and Cancelled is 5. Any other text falls to the last
            ' branch, which has no method filter.
            If ReportFilters(0) = "Added Entries" Then
                ' orgamt is the vchamount of the latest earlier checklist row for the same
                ' voucher, so it is the amount before this change. For a first entry it is NULL,
                ' which gives a blank Org. Vch. Amt. below.
                SQLQuery = "Select *  " & _
                ",(select top 1 c.vchamount from checklist as c where c.entrydate<checklist.entrydate and c.vchcode=checklist.vchcode order by c.entrydate desc) as orgamt " & _
                "from checklist where type=2 and " & _
                "tranmasttype in(2,3,4,5,6,7,8,9,10,11,12,13,26,27,28,29,30,31,32,33,34,35,36,37,38,39,40,41,42) and method=1 " & _
                " and  entrydate1>=" & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                " and  entrydate1<=" & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
            ElseIf ReportFilters(0) = "Modified Entries" Then
                SQLQuery = "Select *  " & _
                ",(select top 1 c.vchamount from checklist as c where c.entrydate<checklist.entrydate and c.vchcode=checklist.vchcode order by c.entrydate desc) as orgamt " & _
                "from checklist where type=2 and " & _
                "tranmasttype in(2,3,4,5,6,7,8,9,10,11,12,13,26,27,28,29,30,31,32,33,34,35,36,37,38,39,40,41,42) and method=2 " & _
                " and  entrydate1>=" & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                " and  entrydate1<=" & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
            ElseIf ReportFilters(0) = "Regenerated Entries" Then
                SQLQuery = "Select *  " & _
                ",(select top 1 c.vchamount from checklist as c where c.entrydate<checklist.entrydate and c.vchcode=checklist.vchcode order by c.entrydate desc) as orgamt " & _
                "from checklist where type=2 and " & _
                "tranmasttype in(2,3,4,5,6,7,8,9,10,11,12,13,26,27,28,29,30,31,32,33,34,35,36,37,38,39,40,41,42) and method=3 " & _
                " and  entrydate1>=" & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                " and  entrydate1<=" & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
            ElseIf ReportFilters(0) = "Deleted Entries" Then
                SQLQuery = "Select *  " & _
                ",(select top 1 c.vchamount from checklist as c where c.entrydate<checklist.entrydate and c.vchcode=checklist.vchcode order by c.entrydate desc) as orgamt " & _
                "from checklist where type=2 and " & _
                "tranmasttype in(2,3,4,5,6,7,8,9,10,11,12,13,26,27,28,29,30,31,32,33,34,35,36,37,38,39,40,41,42) and method=4 " & _
                " and  entrydate1>=" & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                " and  entrydate1<=" & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
            ElseIf ReportFilters(0) = "Canceled Entries" Then
                SQLQuery = "Select *  " & _
                ",(select top 1 c.vchamount from checklist as c where c.entrydate<checklist.entrydate and c.vchcode=checklist.vchcode order by c.entrydate desc) as orgamt " & _
                "from checklist where type=2 and " & _
                "tranmasttype in(2,3,4,5,6,7,8,9,10,11,12,13,26,27,28,29,30,31,32,33,34,35,36,37,38,39,40,41,42) and method=5 " & _
                " and  entrydate1>=" & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                " and  entrydate1<=" & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
            Else
                ' Same query without the method condition, so every kind of entry in the date
                ' range is listed.
                SQLQuery = "Select *  " & _
                ",(select top 1 c.vchamount from checklist as c where c.entrydate<checklist.entrydate and c.vchcode=checklist.vchcode order by c.entrydate desc) as orgamt " & _
                "from checklist where type=2 and " & _
                "tranmasttype in(2,3,4,5,6,7,8,9,10,11,12,13,26,27,28,29,30,31,32,33,34,35,36,37,38,39,40,41,42) " & _
                " and  entrydate1>=" & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                " and  entrydate1<=" & FormatDate(CDate(ReportFilters(2)), 0, False) & ""
            End If
            rsmast = New ADODB.Recordset
            ' The object created on the previous line is replaced by the recordset this call
            ' returns.
            rsmast = QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            srno = 1

            ' reportAbort is only ever set True in this method, so the loop exits at once unless
            ' the caller has set it back to False before the call.
            Do While Not rsmast.EOF = True

                If AppGlobals.reportAbort Then
                    Exit Do
                End If

                ' Progress is the current position as a percentage. With 50 rows, row 25 gives 25
                ' / 50 * 100 = 50, and the first row already shows 2.
                PrgressBar.Value = srno / rsmast.RecordCount * 100
                srno = srno + 1

                ' Clearing slots 0 to 14 stops values from the previous checklist row carrying
                ' into this one. Slot 15 is set in every branch below.
                str(0) = ""
                str(1) = ""
                str(2) = ""
                str(3) = ""
                str(4) = ""
                str(5) = ""
                str(6) = ""
                str(7) = ""
                str(8) = ""
                str(9) = ""
                str(10) = ""
                str(11) = ""
                str(12) = ""
                str(13) = ""
                str(14) = ""

                Dim RsTran As New ADODB.Recordset
                Dim TranQry As String
                ' For one voucher, this fetches each item line (tran2 rows with trantype 1) with
                ' the series name, item name, party name from tran1.v1, unit name, quantity (v145)
                ' and amount (v151). The voucher code is joined into the SQL text.
                TranQry = "select vchcode,vchtype,vchno,seriescode as seriescde,(select top 1 name from master1 as m where m.code=seriescode) as series" & _
                ",(select name from master1 as m where m.code in(select mastercode1 from tran2 as t where t.trantype=1 and t.vchcode=" & rsmast.Fields("vchcode").Value & " and t.mastercode1=tran2.mastercode1)) as iname" & _
                ",(select name from master1 as m where m.code in(select v1 from tran1 as t where t.vchcode=" & rsmast.Fields("vchcode").Value & ")) as pname" & _
                ",(select name from master1 as m where m.code=tran2.v4) as unit,v145 as qty,v151 as amount from tran2 where trantype=1 " & _
                " and vchcode=" & rsmast.Fields("vchcode").Value & ""
                RsTran = QueryExecutor.RunSqlQueryReturn(TranQry, 1)
                ' A voucher with item lines gives one grid row per line. A voucher with none, such
                ' as a deleted or cancelled one, gives a single summary row in the Else part.
                If RsTran.RecordCount > 0 Then
                    Do While Not RsTran.EOF
                        ' A different voucher from the previous row means this line starts a new
                        ' group, so all entry columns are filled.
                        If vchcode <> rsmast.Fields("vchcode").Value Then

                            str(0) = rsmast.Fields("Computername").Value
                            str(1) = rsmast.Fields("username").Value
                            str(2) = rsmast.Fields("entrydate").Value
                            ' Only methods 1 to 3 are named here. Any other method leaves Action
                            ' blank, because str(3) was cleared at the top of the row loop.
                            If rsmast.Fields("method").Value = 1 Then
                                str(3) = "Add"
                            ElseIf rsmast.Fields("method").Value = 2 Then
                                str(3) = "Modify"
                            ElseIf rsmast.Fields("method").Value = 3 Then
                                str(3) = "Regenerate"
                            End If
                            str(4) = MasterData.Vchtype2ShortName(rsmast.Fields("tranmasttype").Value)
                            str(5) = RsTran.Fields("series").Value
                            If IsDBNull(rsmast.Fields("vchno").Value) Then
                                str(6) = ""
                            Else
                                str(6) = Trim(rsmast.Fields("vchno").Value)
                            End If
                            str(7) = rsmast.Fields("vchdate").Value
                            str(8) = RsTran.Fields("pname").Value

                            str(9) = RsTran.Fields("Iname").Value
                            ' Quantity, rate and amount are shown without sign. For example, a qty
                            ' of -5 is shown as 5.00.
                            If RsTran.Fields("qty").Value > 0 Then
                                str(10) = FormatAmount(RsTran.Fields("qty").Value, 2)
                            Else
                                str(10) = FormatAmount(RsTran.Fields("qty").Value * -1, 2)
                            End If

                            str(11) = RsTran.Fields("unit").Value
                            Dim rate As Object
                            ' The rate is worked out from the line, not read from it. An amount of
                            ' -500 with a qty of -5 gives 100, and 500 with -5 gives -100, which
                            ' is shown as 100.00.
                            rate = (RsTran.Fields("amount").Value / RsTran.Fields("qty").Value)
                            If rate > 0 Then
                                str(12) = FormatAmount(rate, 2)
                            Else
                                str(12) = FormatAmount(rate * -1, 2)
                            End If

                            If RsTran.Fields("amount").Value > 0 Then
                                str(13) = FormatAmount(RsTran.Fields("amount").Value, 2)
                            Else
                                str(13) = FormatAmount(RsTran.Fields("amount").Value * -1, 2)
                            End If

                            ' A NULL orgamt means no earlier checklist row exists for this
                            ' voucher, so the original-amount column is left empty.
                            If IsDBNull(rsmast.Fields("orgamt").Value) Then
                                str(14) = ""
                            Else
                                str(14) = FormatAmount(rsmast.Fields("orgamt").Value, 2)
                            End If

                            str(15) = FormatAmount(rsmast.Fields("vchamount").Value, 2)

                            ' Remembering the entry time lets the next line of this same change be
                            ' told apart from a later change to the same voucher.
                            EntryDate = rsmast.Fields("entrydate").Value
                        Else
                            ' Same voucher, but a different entry time, means a separate change to
                            ' it, so the full entry columns are shown again.
                            If EntryDate <> rsmast.Fields("entrydate").Value Then
                                str(0) = rsmast.Fields("Computername").Value
                                str(1) = rsmast.Fields("username").Value
                                str(2) = rsmast.Fields("entrydate").Value
                                If rsmast.Fields("method").Value = 1 Then
                                    str(3) = "Add"
                                ElseIf rsmast.Fields("method").Value = 2 Then
                                    str(3) = "Modify"
                                ElseIf rsmast.Fields("method").Value = 3 Then
                                    str(3) = "Regenerate"
                                End If
                                str(4) = MasterData.Vchtype2ShortName(rsmast.Fields("tranmasttype").Value)
                                str(5) = RsTran.Fields("series").Value
                                If IsDBNull(rsmast.Fields("vchno").Value) Then
                                    str(6) = ""
                                Else
                                    str(6) = Trim(rsmast.Fields("vchno").Value)
                                End If
                                str(7) = rsmast.Fields("vchdate").Value
                                str(8) = RsTran.Fields("pname").Value

                                str(9) = RsTran.Fields("Iname").Value
                                If RsTran.Fields("qty").Value > 0 Then
                                    str(10) = FormatAmount(RsTran.Fields("qty").Value, 2)
                                Else
                                    str(10) = FormatAmount(RsTran.Fields("qty").Value * -1, 2)
                                End If

                                str(11) = RsTran.Fields("unit").Value
                                Dim rate As Object
                                rate = (RsTran.Fields("amount").Value / RsTran.Fields("qty").Value)
                                If rate > 0 Then
                                    str(12) = FormatAmount(rate, 2)
                                Else
                                    str(12) = FormatAmount(rate * -1, 2)
                                End If

                                If RsTran.Fields("amount").Value > 0 Then
                                    str(13) = FormatAmount(RsTran.Fields("amount").Value, 2)
                                Else
                                    str(13) = FormatAmount(RsTran.Fields("amount").Value * -1, 2)
                                End If

                                If IsDBNull(rsmast.Fields("orgamt").Value) Then
                                    str(14) = ""
                                Else
                                    str(14) = FormatAmount(rsmast.Fields("orgamt").Value, 2)
                                End If

                                str(15) = FormatAmount(rsmast.Fields("vchamount").Value, 2)
                            Else
                                ' A later item line of the same change repeats only the party and
                                ' item details. The entry columns stay blank so the rows read as
                                ' one group.
                                str(0) = ""
                                str(1) = ""
                                str(2) = ""
                                str(3) = ""
                                str(4) = ""
                                str(5) = ""
                                str(6) = ""
                                str(7) = ""
                                str(8) = RsTran.Fields("pname").Value

                                str(9) = RsTran.Fields("Iname").Value
                                If RsTran.Fields("qty").Value > 0 Then
                                    str(10) = FormatAmount(RsTran.Fields("qty").Value, 2)
                                Else
                                    str(10) = FormatAmount(RsTran.Fields("qty").Value * -1, 2)
                                End If

                                str(11) = RsTran.Fields("unit").Value
                                Dim rate As Object
                                rate = (RsTran.Fields("amount").Value / RsTran.Fields("qty").Value)
                                If rate > 0 Then
                                    str(12) = FormatAmount(rate, 2)
                                Else
                                    str(12) = FormatAmount(rate * -1, 2)
                                End If

                                If RsTran.Fields("amount").Value > 0 Then
                                    str(13) = FormatAmount(RsTran.Fields("amount").Value, 2)
                                Else
                                    str(13) = FormatAmount(RsTran.Fields("amount").Value * -1, 2)
                                End If
                                ' Voucher totals appear only on the group's first row, so
                                ' continuation rows leave both amount columns empty.
                                str(14) = ""
                                str(15) = ""
                            End If
                            EntryDate = rsmast.Fields("entrydate").Value
                        End If
                        ' Updated after every item line, so the next line or checklist row is
                        ' compared against this voucher.
                        vchcode = rsmast.Fields("vchcode").Value

                        MastItem = New Windows.Forms.ListViewItem(str)
                        ' The Tag holds voucher code, series code and voucher type, each followed
                        ' by a semicolon, for example "1023;45;9;".
                        MastItem.Tag = RsTran.Fields("vchcode").Value & ";" & RsTran.Fields("seriescde").Value & ";" & RsTran.Fields("vchtype").Value & ";"
                        MastList.Items.Add(MastItem)
                        RsTran.MoveNext()
                    Loop
                Else
                    ' With no item lines, one row shows the entry details. Series, party, item and
                    ' unit stay empty, and quantities are zero.
                    str(0) = rsmast.Fields("Computername").Value
                    str(1) = rsmast.Fields("username").Value
                    str(2) = rsmast.Fields("entrydate").Value
                    ' Only Delete and Cancel are named here. Other methods leave Action blank.
                    If rsmast.Fields("method").Value = 4 Then
                        str(3) = "Delete"
                    ElseIf rsmast.Fields("method").Value = 5 Then
                        str(3) = "Cancel"
                    End If
                    str(4) = MasterData.Vchtype2ShortName(rsmast.Fields("tranmasttype").Value)
                    str(5) = ""
                    If IsDBNull(rsmast.Fields("vchno").Value) Then
                        str(6) = ""
                    Else
                        str(6) = Trim(rsmast.Fields("vchno").Value)
                    End If
                    str(7) = rsmast.Fields("vchdate").Value
                    str(8) = ""
                    str(9) = ""
                    ' Zero quantity, rate and item amount are written through FormatAmount, so
                    ' they look the same as real values.
                    str(10) = FormatAmount(0, 2)
                    str(11) = ""
                    str(12) = FormatAmount(0, 2)
                    str(13) = FormatAmount(0, 2)

                    If IsDBNull(rsmast.Fields("orgamt").Value) Then
                        str(14) = ""
                    Else
                        str(14) = FormatAmount(rsmast.Fields("orgamt").Value, 2)
                    End If

                    str(15) = FormatAmount(rsmast.Fields("vchamount").Value, 2)
                    MastItem = New Windows.Forms.ListViewItem(str)
                    ' Rows added here get no Tag, unlike the item-line rows above.
                    MastList.Items.Add(MastItem)
                End If
                ' Moves to the next checklist entry. Each of its item lines was already read by
                ' the inner query.
                rsmast.MoveNext()
            Loop
        End If

        ' Both the short refresh path and a finished (or aborted) load end here. The flags are set
        ' True, the progress bar is hidden, and DoEvents lets the form process pending messages
        ' and repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
