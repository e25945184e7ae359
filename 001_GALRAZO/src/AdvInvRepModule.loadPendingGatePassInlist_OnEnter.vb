' Fills a ListView with gate-pass entries for one party and one reference code within a date
' range, then marks the report as finished. ReportFilters supplies the inputs by position: 0 is
' the from-date, 1 is the to-date, 2 is the amount flag ("Y"), 3 is the party code and 4 is the
' reference code. Two queries run against VchItemRef_GatePass. Method-1 rows of voucher type 28
' are labelled "Gate Pass", and method-2 rows of every other voucher type are labelled "New Ref.".
' Each row's Tag carries the voucher code, type and series. ReportState.reportAbort is checked on
' every row, and every path ends at EndReport, which sets the shared ReportState flags and hides
' the progress bar.
Imports System.Drawing.Printing
Partial Public Class AdvInvRepModule

    '* [Local] Sub LoadPendingGatePassIn List
    '* [Purpose] To Load Gate Pass Statement  
    Public Sub loadPendingGatePassInlist_OnEnter(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rowcnt As Long

        ' ReportReload is set to True by the Else branch, so it is the later call with the refresh
        ' box ticked that leaves the list untouched and only runs the end-of-report step.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
            GoTo EndReport
        Else
            ReportReload = True : LableHading.Text = "Gate Pass In Statement" : MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        End If

        'set header text
        setheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If ReportState.Comp_CompanyDateType = COMPDATE_ENGLISH Then
            Lbl_Header5.Text = "From : " & dateshow(CDate(ReportFilters(0))) & " To : " & dateshow(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' Eight fixed columns are added, plus Amount at index 8 only when ReportFilters(2) is "Y".
        ' Both row loops fill ROWARRAY in the same order so that each value lands under its
        ' column.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 90, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref Type", 90, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Detail", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        If ReportFilters(2) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        ' ROWARRAY has 21 slots, and each slot becomes a subitem. Subitems beyond the added
        ' columns are not displayed.
        Dim ROWARRAY(20) As String
        Dim pos As Double = 0

        resetpg("PendingGatePassInlist_OnEnter", MastList)

        ' Every scalar subquery takes TOP 1, so a voucher with several tran2 lines shows the
        ' values of only one of them. Unit is resolved in two steps: the item's V1 code is found
        ' in master1, then that code's name is looked up.
        Dim sql As String = "  select dated ,vchno ,vchtype ,vchcode ,itemcode " &
                            " , (select Top 1 Name from master1 as m where m.code=VchItemRef_GatePass.Partycode) as party_name " &
                            " , (select Top 1 v1 from tran2 as t where t.vchcode=VchItemRef_GatePass.vchcode) as qty " &
                            " , (select Top 1 v11 from tran2 as t where t.vchcode=VchItemRef_GatePass.vchcode) as amt " &
                            " , (select Top 1 name from master1 where code in(Select V1 from master1 as m1 where M1.Code = VchItemRef_GatePass.Itemcode )) as unit " &
                            " , (select Top 1 seriescode from tran1 as t where t.vchcode=VchItemRef_GatePass.vchcode) as seriescode "

        ' CLng converts the party and reference filters to integers before they are concatenated
        ' in, so a non-numeric filter raises an error here.
        sql += "   from VchItemRef_GatePass where  method=1 and vchtype= " & CStr(28) & " and partycode = " & CStr(CLng(ReportFilters(3))) & " and refcode= " & CStr(CLng(ReportFilters(4))) & " "
        ' Both date bounds are inclusive, and both are formatted by FormatDate.
        sql += "   and dated >= " & FormatDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  "
        sql += "   order by dated "

        Dim rsRunno As New ADODB.Recordset
        rsRunno = QueryExecutor.RunSqlQueryReturn(sql, 1)

        rowcnt = 1
        Do While rsRunno.EOF = False
            ' A set reportAbort jumps straight to EndReport, so the second query is never run.
            If ReportState.reportAbort = True Then
                GoTo EndReport
            End If
            ' Slots 0–10 are blanked for each row. This keeps a null vchtype, or the skipped
            ' Amount slot, from showing the previous row's value.
            ROWARRAY(0) = "" : ROWARRAY(1) = "" : ROWARRAY(2) = "" : ROWARRAY(3) = "" : ROWARRAY(4) = "" : ROWARRAY(5) = ""
            ROWARRAY(6) = "" : ROWARRAY(7) = "" : ROWARRAY(8) = "" : ROWARRAY(9) = "" : ROWARRAY(10) = ""
            pos = 0

            If ReportState.Comp_CompanyDateType = COMPDATE_ENGLISH Then
                ROWARRAY(pos) = dateshow(CDate(rsRunno.Fields("dated").Value))
            Else
                ROWARRAY(pos) = Format(rsRunno.Fields("dated").Value, "dd-MM-yyyy")
            End If
            pos = pos + 1

            ROWARRAY(pos) = Trim(rsRunno.Fields("vchno").Value) : pos = pos + 1
            ' When vchtype is null the slot stays empty, but pos still advances so the later
            ' columns stay aligned.
            If Not IsDBNull(rsRunno.Fields("vchtype").Value) Then ROWARRAY(pos) = MasterData.Vchtype2ShortName(rsRunno.Fields("vchtype").Value)

            pos = pos + 1

            ROWARRAY(pos) = "Gate Pass" : pos = pos + 1

            ' A null party name becomes an empty string.
            ROWARRAY(pos) = IIf(IsDBNull(rsRunno.Fields("party_name").Value), "", rsRunno.Fields("party_name").Value) : pos = pos + 1
            ROWARRAY(pos) = MasterData.MasterCode2Name(rsRunno.Fields("itemcode").Value)
            pos = pos + 1
            ' Quantity is formatted to InventorySettings.QtyDecimal places.
            ROWARRAY(pos) = MyDecimalString(rsRunno.Fields("qty").Value, InventorySettings.QtyDecimal) : pos = pos + 1
            ROWARRAY(pos) = IIf(IsDBNull(rsRunno.Fields("unit").Value), "", rsRunno.Fields("unit").Value) : pos = pos + 1

            ' Amount is written only under the same "Y" flag that added the Amount column.
            If ReportFilters(2) = "Y" Then ROWARRAY(pos) = DecimalPoint(rsRunno.Fields("amt").Value, Curr_Settings.CurrencyDecimalPlace) : pos = pos + 1  '10-01-2015 amount


            Dim LItem As New ListViewItem(ROWARRAY)

            ' The Tag is built as "vchcode;vchtype;seriescode;" with a trailing semicolon. For
            ' example, vchcode 1520, type 28 and series 3 give "1520;28;3;".
            LItem.Tag = rsRunno.Fields("Vchcode").Value & ";" & rsRunno.Fields("vchtype").Value & ";" & rsRunno.Fields("SeriesCode").Value & ";"
            MastList.Items.Add(LItem)

            rsRunno.MoveNext()

        Loop

        ' This query sums tran2 v145 and v11 over the trantype 1 lines instead of taking one line.
        ' A voucher with lines of 4 and 6 therefore shows a quantity of 10. Unit comes from the
        ' first master1 name matching any of those lines' v4 codes.
        sql = "         select dated,vchno,vchtype,vchcode,itemcode "
        sql += " , (select  Name from master1 as m where m.code=VchItemRef_GatePass.Partycode) as party_name"
        sql += " , (select sum(v145) from tran2 as t where t.vchcode=VchItemRef_GatePass.vchcode and trantype =1 ) as qty"
        sql += " , (select sum(v11) from tran2 as t where t.vchcode=VchItemRef_GatePass.vchcode and trantype =1) as amt"
        sql += " , (select Top 1 name from master1 where code in(select v4 from tran2 as t where t.vchcode=VchItemRef_GatePass.vchcode and trantype = 1)) as unit"
        sql += " , (select seriescode from tran1 as t where t.vchcode=VchItemRef_GatePass.vchcode) as seriescode "
        ' The filter selects method 2 and every voucher type except 28, with the same party,
        ' reference and date bounds as the first query.
        sql += "  from VchItemRef_GatePass where  method=2 and not vchtype= " & CStr(28) & " and partycode = " & CStr(CLng(ReportFilters(3))) & " and refcode= " & CStr(CLng(ReportFilters(4))) & " "
        sql += "  and dated >= " & FormatDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(1)), 0, False) & "  "
        sql += "  order by dated"

        Dim rsRunno1 As New ADODB.Recordset
        rsRunno1 = QueryExecutor.RunSqlQueryReturn(sql, 1)

        rowcnt = 1

        Do While rsRunno1.EOF = False

            ' On abort this loop exits and falls through to EndReport, reaching the same end state
            ' as the first loop.
            If ReportState.reportAbort = True Then
                Exit Do
            End If

            ROWARRAY(0) = "" : ROWARRAY(1) = "" : ROWARRAY(2) = "" : ROWARRAY(3) = "" : ROWARRAY(4) = "" : ROWARRAY(5) = ""
            ROWARRAY(6) = "" : ROWARRAY(7) = "" : ROWARRAY(8) = "" : ROWARRAY(9) = "" : ROWARRAY(10) = ""
            pos = 0


            If ReportState.Comp_CompanyDateType = COMPDATE_ENGLISH Then
                ROWARRAY(pos) = dateshow(CDate(rsRunno1.Fields("dated").Value))
            Else
                ROWARRAY(pos) = Format(rsRunno1.Fields("dated").Value, "dd-MM-yyyy")
            End If
            pos = pos + 1
            ROWARRAY(pos) = Trim(rsRunno1.Fields("vchno").Value) : pos = pos + 1
            If Not IsDBNull(rsRunno1.Fields("vchtype").Value) Then ROWARRAY(pos) = MasterData.Vchtype2ShortName(rsRunno1.Fields("vchtype").Value)
            pos = pos + 1


            ' These rows are appended after all of the first query's rows. The list is therefore
            ' sorted by date within each group, not across the two groups.
            ROWARRAY(pos) = "New Ref." : pos = pos + 1

            ROWARRAY(pos) = IIf(IsDBNull(rsRunno1.Fields("party_name").Value), "", rsRunno1.Fields("party_name").Value) : pos = pos + 1
            ROWARRAY(pos) = MasterData.MasterCode2Name(rsRunno1.Fields("itemcode").Value) : pos = pos + 1
            ROWARRAY(pos) = MyDecimalString(rsRunno1.Fields("qty").Value, InventorySettings.QtyDecimal) : pos = pos + 1
            ROWARRAY(pos) = IIf(IsDBNull(rsRunno1.Fields("unit").Value), "", rsRunno1.Fields("unit").Value) : pos = pos + 1

            If ReportFilters(2) = "Y" Then ROWARRAY(pos) = DecimalPoint(rsRunno1.Fields("amt").Value, Curr_Settings.CurrencyDecimalPlace) : pos = pos + 1  '10-01-2015 amount

            Dim LItem As New ListViewItem(ROWARRAY)
            LItem.Tag = rsRunno1.Fields("Vchcode").Value & ";" & rsRunno1.Fields("vchtype").Value & ";" & rsRunno1.Fields("SeriesCode").Value & ";"
            MastList.Items.Add(LItem)

            rsRunno1.MoveNext()
        Loop

EndReport:
        ' Both the skip path and the normal path finish here. They set tmpentercnt and
        ' reportAbort, hide the progress bar, and call DoEvents so the form repaints.
        ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()

    End Sub

End Class
