' Builds two job-work statements in a ListView, one for sale-side challans and one for
' purchase-side, each pairing a vchitemref voucher line with the first adjusting line that shares
' its refcode. Both methods take the same path: a reload guard driven by the refresh checkbox and
' the ByRef ReportReload flag, then column setup that depends on the amount flag, then a filtered
' main query, then a per-row lookup of the adjusting voucher. They share AppGlobals.reportAbort
' and AppGlobals.tmpentercnt with the caller. reportAbort is polled on every row and set to True
' when a method ends, so the caller must clear it before the next run. The two methods differ only
' in heading text and in the vchtype and rectype codes they query.
Partial Public Class JobWorkRepModule

    ''' <summary>
    ''' Sale side: main rows are vchtype 11, Method 1, rectype 12, and their adjustments are vchtype
    ''' 9, Method 2, rectype 12. ReportFilters is read by position: 0 is the party filter mode, 1
    ''' the group name, 2 the account or category name, 3 and 4 the date bounds, and 7 is "Y" to
    ''' show amount columns.
    ''' </summary>
    Public Sub loadJobChargesChallansSaleSStatement(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim REC_NOS As Long
        ' When refresh is ticked and a load has already happened, the list is left untouched and
        ' only the progress state is reset. The other branch sets ReportReload, which the caller
        ' sees because it is ByRef, so a later call with refresh ticked skips the rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Job Work for Sale Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ShowFilters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ShowFilters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            ' With amounts shown there are twelve columns, otherwise ten. The index walk below
            ' fills Mastitm in the same order, so each value lands under its header.
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Adj. Vchno", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Adj Amount", 100, HorizontalAlignment.Right)
            End If
            Dim StrSql As String
            Dim TmpRs As New ADODB.Recordset
            Dim Strsql2 As String
            Dim TmpRs2 As ADODB.Recordset
            Dim Mastitm(40) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.BeginUpdate()
            Dim lvi As ListViewItem
            ' VICode is the first Mastercode1 from the tran2 line with the same voucher code and
            ' serial number and trantype 1. It supplies the item name of the main row, while the
            ' adjusting row uses its own itemCode field.
            Strsql2 = "select * ,(select Top 1 Mastercode1 from tran2 where Tran2.vchcode = vchitemref.vchcode and Tran2.Srno = vchitemref.itemsrno and tran2.trantype =1 ) as VICode from vchitemref where  "
            ' Both date bounds are inclusive, so a voucher dated on either end date is listed.
            Strsql2 = Strsql2 & "   dated>=" & ConvertDateForSql(ReportFilters.Item(3), 0, False) & "  and dated<=" & ConvertDateForSql(ReportFilters.Item(4), 0, False) & " "

            Strsql2 = Strsql2 & " and  vchtype = 11  and Method = 1 and rectype in (12) "
            ' ALL adds no party condition. Each other mode narrows PartyCode, and a mode value not
            ' matched by any branch also leaves every party in.
            If ReportFilters.Item(0) = "ALL" Then
                Strsql2 = Strsql2 & ""
            End If
            If ReportFilters.Item(0) = "GROUP" Then
                ' -1 is appended straight after the converted group codes inside the IN list, so
                ' if no codes come back the list is just -1.
                Strsql2 = Strsql2 & " and PartyCode in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertGroupNameToCode(ReportFilters.Item(1), False) & "-1))"
            End If
            If ReportFilters.Item(0) = "ONE" Then
                Strsql2 = Strsql2 & " and PartyCode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ""
            End If
            If ReportFilters.Item(0) = "SELECTED" Then
                ' TempSelectedAccount is pasted into the SQL as it stands, so it must already be a
                ' comma-separated list of party codes.
                Strsql2 = Strsql2 & " and PartyCode in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters.Item(0) = "CATEGORY" Then
                Strsql2 = Strsql2 & " and PartyCode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
            End If
            ' Rows come out by date, then voucher number, then voucher code, and the list keeps
            ' that order.
            Strsql2 = Strsql2 & "  order by dated,vchno,vchcode "

            TmpRs2 = New ADODB.Recordset
            TmpRs2 = QueryExecutor.RunSqlQueryReturn(Strsql2, 1)

            REC_NOS = 1

            Dim i As Integer = 0
            Dim MgstrCol As Boolean = False
            ' The abort flag is tested before each row, so if reportAbort is still True from an
            ' earlier run the loop stops at once and an empty list is shown.
            Do While Not (TmpRs2.EOF)

                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' REC_NOS starts at 1, so with 4 records the bar reads 25, 50, 75 and 100. An
                ' empty result never enters the loop, so RecordCount is never zero here.
                PrgressBar.Value = (REC_NOS) / TmpRs2.RecordCount * 100
                REC_NOS = REC_NOS + 1
                ' Slots are blanked for every row so that a row with no adjustment does not carry
                ' the previous row's adjustment values. Slot 40 is never written and stays empty.
                For J As Integer = 0 To 39
                    Mastitm(J) = ""
                Next
                i = 0
                Mastitm(i) = Trim(TmpRs2.Fields("Vchno").Value)
                i = i + 1
                Mastitm(i) = Format(TmpRs2.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                Mastitm(i) = MasterData.Vchtype2ShortName(TmpRs2.Fields("Vchtype").Value)
                i = i + 1
                Mastitm(i) = MasterData.MasterCode2Name(TmpRs2.Fields("VICode").Value)

                i = i + 1
                Mastitm(i) = funcRoundDbl(TmpRs2.Fields("Mainqty").Value, 2)
                i = i + 1
                ' After this step i is 6 with amounts or 5 without, which is exactly where the
                ' adjustment columns begin.
                If ReportFilters.Item(7) = "Y" Then
                    Mastitm(i) = funcRoundDbl(TmpRs2.Fields("amount").Value, 2)
                    i = i + 1
                End If

                ' The adjusting voucher is found through the shared refcode. Only the first
                ' returned record is used, even if several match.
                StrSql = "select * from vchitemref where vchtype  = 9 and Method = 2 and rectype  = 12 and  refcode = " & (TmpRs2.Fields("Refcode").Value) & ""
                TmpRs = QueryExecutor.RunSqlQueryReturn(StrSql, 1)

                ' When nothing matches, the adjustment cells stay blank and the row still shows
                ' its main voucher.
                If TmpRs.RecordCount > 0 Then
                    Mastitm(i) = Trim(TmpRs.Fields("Vchno").Value)
                    i = i + 1
                    Mastitm(i) = Format(TmpRs.Fields("dated").Value, "dd-MM-yyyy")
                    i = i + 1
                    Mastitm(i) = MasterData.Vchtype2ShortName(TmpRs.Fields("Vchtype").Value)
                    i = i + 1
                    Mastitm(i) = MasterData.MasterCode2Name(TmpRs.Fields("itemCode").Value)

                    i = i + 1
                    ' Quantity and amount are negated for display, so a stored -10 appears as 10.
                    Mastitm(i) = funcRoundDbl(TmpRs.Fields("Mainqty").Value * -1, 2)
                    i = i + 1
                    If ReportFilters.Item(7) = "Y" Then
                        Mastitm(i) = funcRoundDbl(TmpRs.Fields("amount").Value * -1, 2)
                        i = i + 1
                    End If
                End If

                ' AddValuesListView receives the filled array and the main record's item code
                ' before the row itself is added.
                AddValuesListView(MastList, Mastitm, 0, 1, 1, 1, TmpRs2.Fields("Itemcode").Value)


                ' The item is built from all 41 strings, and cells beyond the column count are not
                ' displayed. Each row gets Tag 0 and black text.
                lvi = New ListViewItem(Mastitm)
                lvi.Tag = 0
                lvi.ForeColor = System.Drawing.Color.Black
                MastList.Items.Add(lvi)
                TmpRs2.MoveNext()
            Loop

        End If
        ' EndUpdate runs on both branches, including the reload-guard path.
        MastList.EndUpdate()

        ' reportAbort ends up True on every exit, including after a full run, and the progress bar
        ' is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Purchase side: the same flow as the sale statement, but main rows are vchtype 4, Method 1,
    ''' rectype 29 and adjustments are vchtype 2, Method 2, rectype 29.
    ''' </summary>
    Public Sub loadJobChargesChallansPurchaseStatement(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim REC_NOS As Long
        ' The same guard applies: a ticked refresh after an earlier load leaves the existing list
        ' in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Job Work for Purchase Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ShowFilters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ShowFilters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Adj. Vchno", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("Adj Amount", 100, HorizontalAlignment.Right)
            End If
            Dim StrSql As String
            Dim TmpRs As New ADODB.Recordset
            Dim Strsql2 As String
            Dim TmpRs2 As ADODB.Recordset
            Dim Mastitm(40) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.BeginUpdate()
            Dim lvi As ListViewItem
            ' As on the sale side, VICode comes from the matching tran2 line with trantype 1 and
            ' names the item of the main row.
            Strsql2 = "select * ,(select Top 1 Mastercode1 from tran2 where Tran2.vchcode = vchitemref.vchcode and Tran2.Srno = vchitemref.itemsrno and tran2.trantype =1 ) as VICode from vchitemref where  "
            Strsql2 = Strsql2 & "   dated>=" & ConvertDateForSql(ReportFilters.Item(3), 0, False) & "  and dated<=" & ConvertDateForSql(ReportFilters.Item(4), 0, False) & " "

            ' Only the voucher codes differ from the sale query, and the party filters that follow
            ' are identical.
            Strsql2 = Strsql2 & " and  vchtype = 4 and Method = 1  and   rectype in (29) "
            If ReportFilters.Item(0) = "ALL" Then
                Strsql2 = Strsql2 & ""
            End If
            If ReportFilters.Item(0) = "GROUP" Then
                Strsql2 = Strsql2 & " and PartyCode in (select code from master1 where mastertype=2 and parentgrp in (" & ConvertGroupNameToCode(ReportFilters.Item(1), False) & "-1))"
            End If
            If ReportFilters.Item(0) = "ONE" Then
                Strsql2 = Strsql2 & " and PartyCode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ""
            End If
            If ReportFilters.Item(0) = "SELECTED" Then
                Strsql2 = Strsql2 & " and PartyCode in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters.Item(0) = "CATEGORY" Then
                Strsql2 = Strsql2 & " and PartyCode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
            End If
            Strsql2 = Strsql2 & "  order by dated,vchno,vchcode "

            TmpRs2 = New ADODB.Recordset
            TmpRs2 = QueryExecutor.RunSqlQueryReturn(Strsql2, 1)

            REC_NOS = 1

            Dim i As Integer = 0
            Dim MgstrCol As Boolean = False
            ' A leftover True in reportAbort ends this loop before the first row.
            Do While Not (TmpRs2.EOF)

                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = (REC_NOS) / TmpRs2.RecordCount * 100
                REC_NOS = REC_NOS + 1
                ' Clearing each row keeps a missing adjustment from showing the previous row's
                ' values.
                For J As Integer = 0 To 39
                    Mastitm(J) = ""
                Next
                i = 0
                Mastitm(i) = Trim(TmpRs2.Fields("Vchno").Value)
                i = i + 1
                Mastitm(i) = Format(TmpRs2.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                Mastitm(i) = MasterData.Vchtype2ShortName(TmpRs2.Fields("Vchtype").Value)
                i = i + 1
                Mastitm(i) = MasterData.MasterCode2Name(TmpRs2.Fields("VICode").Value)

                i = i + 1
                Mastitm(i) = funcRoundDbl(TmpRs2.Fields("Mainqty").Value, 2)
                i = i + 1
                If ReportFilters.Item(7) = "Y" Then
                    Mastitm(i) = funcRoundDbl(TmpRs2.Fields("amount").Value, 2)
                    i = i + 1
                End If

                ' The adjustment is linked by refcode, and only its first record fills the
                ' adjustment columns.
                StrSql = "select * from vchitemref where vchtype  = 2 and Method = 2 and rectype  = 29 and  refcode = " & (TmpRs2.Fields("Refcode").Value) & ""
                TmpRs = QueryExecutor.RunSqlQueryReturn(StrSql, 1)

                If TmpRs.RecordCount > 0 Then
                    Mastitm(i) = Trim(TmpRs.Fields("Vchno").Value)
                    i = i + 1
                    Mastitm(i) = Format(TmpRs.Fields("dated").Value, "dd-MM-yyyy")
                    i = i + 1
                    Mastitm(i) = MasterData.Vchtype2ShortName(TmpRs.Fields("Vchtype").Value)
                    i = i + 1
                    Mastitm(i) = MasterData.MasterCode2Name(TmpRs.Fields("itemCode").Value)

                    i = i + 1
                    ' The negation turns a stored -5 into 5, matching the sale statement.
                    Mastitm(i) = funcRoundDbl(TmpRs.Fields("Mainqty").Value * -1, 2)
                    i = i + 1
                    If ReportFilters.Item(7) = "Y" Then
                        Mastitm(i) = funcRoundDbl(TmpRs.Fields("amount").Value * -1, 2)
                        i = i + 1
                    End If
                End If

                ' As on the sale side, the item code passed along comes from the main record, not
                ' from the adjustment.
                AddValuesListView(MastList, Mastitm, 0, 1, 1, 1, TmpRs2.Fields("Itemcode").Value)


                lvi = New ListViewItem(Mastitm)
                lvi.Tag = 0
                lvi.ForeColor = System.Drawing.Color.Black
                MastList.Items.Add(lvi)
                TmpRs2.MoveNext()
            Loop

        End If
        ' EndUpdate is reached whether or not the list was rebuilt.
        MastList.EndUpdate()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
