' Fills a ListView with batch-level rows for one item and one voucher, read from batchdetails by a
' single SQL query built from the ReportFilters list, and keeps running column totals in
' Throw_Total_Footer. loadOnEnterAccBatchEntry first checks the RefreshReport/ReportReload pair to
' decide whether to run at all. It then sets up the columns and header labels, builds the query
' and walks the recordset row by row. Progress shows on the passed ProgressBar, and the
' AppGlobals.reportAbort flag can stop the walk between rows. On finishing or exiting early it
' sets AppGlobals.tmpentercnt and reportAbort to True and hides the progress bar.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the item name, 3
    ''' is the quantity unit ("Main", "Alternate" or "Sub"), 4 is the MC name and 5 is the voucher
    ''' code, where 0 selects the opening-stock source. ReportReload is ByRef, so the caller sees it
    ''' become True after the first full run.
    ''' </summary>
    Public Sub loadOnEnterAccBatchEntry(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RecordCounter As Integer
        Dim VchTypeFilter As String

        Dim LvItems() As String
        Dim Lc As ListViewItem
        Dim RowCounter As Integer
        ' Starts at 0 and holds the previous row's mastercode2; a change marks a row that gets the
        ' full voucher and item details.
        Dim lastentercode As Double

        Dim query As String
        Dim RS As Recordset

        ' With the refresh box ticked, a call made after a completed load does not reload; it only
        ' resets the shared flags and the progress bar, the same way the normal ending does.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Set before loading so that the guard above takes effect on the next call.
        ReportReload = True
        LableHading.Text = "On Enter Account Batch Entries"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ResetTotalHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ''10/05/2016 for jobwork out
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Batch No", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Batch Qty", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ResetTotalHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Headers 2 and 3 echo the item and MC filters, and the date line's format depends on the
        ' company date type.
        Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
        Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(4)
        Lbl_Header4.Text = ""
        If AppGlobals.Comp_CompanyDateType = cApril Then
            Lbl_Header5.Text = "Date From : " & GetDateString(ReportFilters.Item(0)) & " To : " & GetDateString(ReportFilters.Item(1))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If

        ' Gives indices 0 to 20; the row logic fills only 0 to 8, matching the nine columns added
        ' above.
        ReDim LvItems(20)
        SetHeaders("OnEnterAccBatchEntry", MastList)

        ' A voucher code of 0 takes the item quantity and amount from masteropnitem (v1, v2 or v3
        ' by unit, and v4 for the amount). Any other code takes them from the matching tran2 row
        ' (v145, v146 or v147, and v151 for the amount). The batchdetails part and its filters are
        ' the same in both branches.
        If ReportFilters.Item(5) = 0 Then
            ' The party subquery names the master1 record whose code equals v1 of the tran1 row
            ' for the selected voucher, so every row gets the same party.
            query = "select dated,(select seriescode from tran1 where tran1.vchcode=batchdetails.vchcode) as series,vchtype,vchno,vchcode,mastercode1,mastercode2,batchno,(select name from master1 where code = " & _
            "" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Iname,srno,(select name from master1 as m where m.code in(select v1 from tran1 as t where t.vchcode=" & Val(ReportFilters.Item(5)) & "))as party,"
            If ReportFilters.Item(3) = "Main" Then
                query = query & " mainqty as batchqty,"
                query &= " (select v1 from masteropnitem as b where b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Itemqty,"
            ElseIf ReportFilters.Item(3) = "Alternate" Then
                query = query & " altqty as batchqty,"
                query &= " (select v2 from masteropnitem as b where b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Itemqty,"
            ElseIf ReportFilters.Item(3) = "Sub" Then
                query = query & " subqty as batchqty,"
                query &= " (select v3 from masteropnitem as b where b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Itemqty,"
            End If

            ' Rows are limited to the chosen item (mastercode2), the selected voucher and the MC
            ' (mastercode1), and MasterName2Code turns each name into a code.
            query &= " (select v4 from masteropnitem as b where b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as itemamt,v3 as batchamt" & _
            " from batchdetails where  " & VchTypeFilter & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and vchcode=" & Val(ReportFilters.Item(5)) & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & ""
            ' Both date bounds are inclusive.
            query &= " and dated >=" + DateToQueryString(CDate(ReportFilters.Item(0)), 0, False) + _
            "  and dated <=" + DateToQueryString(CDate(ReportFilters.Item(1)), 0, False) + ""
            ' The unit column in the group-by matches the one selected as batchqty above; any unit
            ' text other than "Alternate" or "Sub" groups on mainqty. Grouping on all the selected
            ' batchdetails columns collapses duplicate rows into one.
            query &= " group by dated,vchtype,vchno,mastercode1,srno,vchcode,mastercode2," & IIf(ReportFilters.Item(3) = "Alternate", "altqty", IIf(ReportFilters.Item(3) = "Sub", "subqty", "mainqty")) & ",v3,batchno order by dated"

        Else

            query = "select dated,(select seriescode from tran1 where tran1.vchcode=batchdetails.vchcode) as series,vchtype,vchno,vchcode,mastercode1,mastercode2,batchno,(select name from master1 where code = " & _
            "" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Iname,srno,(select name from master1 as m where m.code in(select v1 from tran1 as t where t.vchcode=" & Val(ReportFilters.Item(5)) & "))as party,"
            If ReportFilters.Item(3) = "Main" Then
                query = query & " mainqty as batchqty,"
                query = query & " (select v145 from tran2 as b where  b." & VchTypeFilter & " and b.vchcode=" & Val(ReportFilters.Item(5)) & " and b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Itemqty,"
            ElseIf ReportFilters.Item(3) = "Alternate" Then
                query = query & " altqty as batchqty,"
                query = query & " (select v146 from tran2 as b where  b." & VchTypeFilter & " and b.vchcode=" & Val(ReportFilters.Item(5)) & " and b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Itemqty,"
            ElseIf ReportFilters.Item(3) = "Sub" Then
                query = query & " subqty as batchqty,"
                query = query & " (select v147 from tran2 as b where  b." & VchTypeFilter & " and b.vchcode=" & Val(ReportFilters.Item(5)) & " and b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as Itemqty,"
            End If

            query = query & " (select v151 from tran2 as b where  b." & VchTypeFilter & " and b.vchcode=" & Val(ReportFilters.Item(5)) & " and b.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & ") as itemamt,v3 as batchamt" & _
            " from batchdetails where  " & VchTypeFilter & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and vchcode=" & Val(ReportFilters.Item(5)) & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(4), 11, 0) & ""
            query &= " and dated >=" + DateToQueryString(CDate(ReportFilters.Item(0)), 0, False) + _
            "  and dated <=" + DateToQueryString(CDate(ReportFilters.Item(1)), 0, False) + ""
            query &= " group by dated,vchtype,vchno,mastercode1,srno,vchcode,mastercode2," & IIf(ReportFilters.Item(3) = "Alternate", "altqty", IIf(ReportFilters.Item(3) = "Sub", "subqty", "mainqty")) & ",v3,batchno order by dated"
        End If

        RS = New Recordset

        RS = QueryExecutor.RunSqlQueryReturn(query, 1)
        RecordCounter = 1

        ' The loop checks AppGlobals.reportAbort before each row, and this method never sets it to
        ' False, so the caller must clear it first or no rows are listed.
        Do While Not RS.EOF
            If AppGlobals.reportAbort Then
                Exit Do
            End If
            ' The percentage comes from a 1-based counter: with 12 records the third row sets the
            ' bar to 3/12*100 = 25, and the last row sets it to 100.
            PrgressBar.Value = (RecordCounter / RS.RecordCount) * 100
            RecordCounter = RecordCounter + 1

            ' Only slots 0 to 9 are blanked for each row; the branches below then overwrite 5 to 8
            ' in order.
            LvItems(0) = ""
            LvItems(1) = ""
            LvItems(2) = ""
            LvItems(3) = ""
            LvItems(4) = ""

            LvItems(5) = ""
            LvItems(6) = ""
            LvItems(7) = ""
            LvItems(8) = ""
            LvItems(9) = ""

            ' RowCounter walks the quantity and batch columns from index 5 (Qty. In) to 8 (Batch
            ' Qty). Each branch advances it exactly once per column, which keeps the columns
            ' aligned.
            RowCounter = 5
            ' The query restricts mastercode2 to one item code, so only the first row differs from
            ' the starting 0. That row gets the date, type, number, party, item and item quantity;
            ' every later row shows only the batch number and quantity.
            If lastentercode <> RS.Fields("mastercode2").Value Then
                If AppGlobals.Comp_CompanyDateType = cApril Then
                    LvItems(0) = GetDateString(RS.Fields("dated").Value)
                Else
                    LvItems(0) = Format(CDate(RS.Fields("dated").Value), "dd-MM-yyyy")
                End If
                LvItems(1) = MasterData.Vchtype2ShortName(RS.Fields("VchType").Value)
                LvItems(2) = Trim(RS.Fields("VchNo").Value)
                If Not IsDBNull(RS.Fields("party").Value) Then LvItems(3) = RS.Fields("party").Value
                LvItems(4) = RS.Fields("Iname").Value

                ' A positive item quantity goes to Qty. In and a negative one, made positive, goes
                ' to Qty. Out; zero leaves both blank. For example, -4.5 leaves column 5 blank and
                ' puts FormatValue(4.5, 2) in column 6.
                If RS.Fields("itemqty").Value > 0 Then

                    LvItems(RowCounter) = FormatValue(RS.Fields("itemqty").Value, 2)

                    ' Footer totals are stored as formatted strings, one per column index, and a
                    ' blank slot is seeded with 0 so that CDbl can parse it before the addition.
                    If Len(Trim(Throw_Total_Footer(RowCounter))) = 0 Then Throw_Total_Footer(RowCounter) = 0
                    Throw_Total_Footer(RowCounter) = FormatValue(CDbl(Throw_Total_Footer(RowCounter)) + CDbl(RS.Fields("itemqty").Value), 2)

                    RowCounter = RowCounter + 1
                Else

                    LvItems(RowCounter) = ""

                    RowCounter = RowCounter + 1
                End If


                If RS.Fields("itemqty").Value < 0 Then

                    LvItems(RowCounter) = FormatValue(RS.Fields("itemqty").Value * -1, 2)

                    If Len(Trim(Throw_Total_Footer(RowCounter))) = 0 Then Throw_Total_Footer(RowCounter) = 0
                    Throw_Total_Footer(RowCounter) = FormatValue(CDbl(Throw_Total_Footer(RowCounter)) + CDbl(RS.Fields("itemqty").Value * -1), 2)

                    RowCounter = RowCounter + 1
                Else

                    LvItems(RowCounter) = ""

                    RowCounter = RowCounter + 1
                End If


                LvItems(RowCounter) = RS.Fields("batchno").Value
                RowCounter = RowCounter + 1
                ' A null batch quantity shows as blank and adds nothing to the footer.
                If Not IsDBNull(RS.Fields("batchqty").Value) Then

                    ' Batch quantity is always listed and totalled as its absolute value, so
                    ' inward and outward batches add together in column 8.
                    If RS.Fields("batchqty").Value < 0 Then

                        LvItems(RowCounter) = FormatValue(RS.Fields("batchqty").Value * -1, 2)

                        If Len(Trim(Throw_Total_Footer(RowCounter))) = 0 Then Throw_Total_Footer(RowCounter) = 0
                        Throw_Total_Footer(RowCounter) = FormatValue(CDbl(Throw_Total_Footer(RowCounter)) + CDbl(RS.Fields("batchqty").Value * -1), 2)

                        RowCounter = RowCounter + 1
                    Else


                        LvItems(RowCounter) = FormatValue(RS.Fields("batchqty").Value, 2)

                        If Len(Trim(Throw_Total_Footer(RowCounter))) = 0 Then Throw_Total_Footer(RowCounter) = 0
                        Throw_Total_Footer(RowCounter) = FormatValue(CDbl(Throw_Total_Footer(RowCounter)) + CDbl(RS.Fields("batchqty").Value), 2)


                        RowCounter = RowCounter + 1
                    End If
                Else

                    LvItems(RowCounter) = ""
                    RowCounter = RowCounter + 1
                End If


            Else

                ' Continuation rows leave the detail and item-quantity columns blank, so the item
                ' quantity is counted in the footer only once.
                LvItems(0) = ""
                LvItems(1) = ""
                LvItems(2) = ""
                LvItems(3) = ""
                LvItems(4) = ""

                LvItems(RowCounter) = ""
                RowCounter = RowCounter + 1
                LvItems(RowCounter) = ""
                RowCounter = RowCounter + 1
                LvItems(RowCounter) = RS.Fields("batchno").Value
                RowCounter = RowCounter + 1
                If Not IsDBNull(RS.Fields("batchqty").Value) Then

                    If RS.Fields("batchqty").Value < 0 Then

                        LvItems(RowCounter) = FormatValue(RS.Fields("batchqty").Value * -1, 2)

                        If Len(Trim(Throw_Total_Footer(RowCounter))) = 0 Then Throw_Total_Footer(RowCounter) = 0
                        Throw_Total_Footer(RowCounter) = FormatValue(CDbl(Throw_Total_Footer(RowCounter)) + CDbl(RS.Fields("batchqty").Value * -1), 2)

                        RowCounter = RowCounter + 1
                    Else


                        LvItems(RowCounter) = FormatValue(RS.Fields("batchqty").Value, 2)

                        If Len(Trim(Throw_Total_Footer(RowCounter))) = 0 Then Throw_Total_Footer(RowCounter) = 0
                        Throw_Total_Footer(RowCounter) = FormatValue(CDbl(Throw_Total_Footer(RowCounter)) + CDbl(RS.Fields("batchqty").Value), 2)


                        RowCounter = RowCounter + 1
                    End If
                Else

                    LvItems(RowCounter) = ""
                    RowCounter = RowCounter + 1
                End If


            End If

            ' Stored after the row is built so that the next row compares against this one.
            lastentercode = RS.Fields("mastercode2").Value

            Lc = New ListViewItem(LvItems)
            ' The tag is "code;vchtype;series ;", using vchcode for nonzero voucher types and
            ' mastercode1 for type 0. For example, vchcode 1520, type 3 and series A give
            ' "1520;3;A ;", with a space before the last semicolon.
            If RS.Fields("vchtype").Value <> 0 Then
                Lc.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("series").Value & " ;"
            Else
                Lc.Tag = RS.Fields("mastercode1").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("series").Value & " ;"
            End If

            MastList.Items.Add(Lc)
            RS.MoveNext()
        Loop
        RS.Close()

        ' This is the same reset as the early exit at the top: the flags are set to True, the bar
        ' is hidden, and DoEvents lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
