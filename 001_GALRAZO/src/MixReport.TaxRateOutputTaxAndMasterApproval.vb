' Builds two read-only reports into a shared ListView, with the report's heading, header and
' footer labels passed in by reference. Both methods follow the same sequence. If the refresh box
' is ticked and a load has already happened, they only stop and hide the progress bar. Otherwise
' they set ReportReload, clear and rebuild the columns, call ReportHeader, and run one query
' through QueryExecutor. They then fill rows while moving the progress bar and checking
' AppGlobals.reportAbort on each row. The first method also accumulates column totals into
' Throw_Total_Footer, and the second adds a per-row lookup of who created each master.
Imports ADODB

Partial Public Class MixReport

    Public Sub LoadTaxRateWiseOutputTaxdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                          ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                          ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                          ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                          ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                          ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                          ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                          ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local row counter for the progress bar; it is separate from AppGlobals.tmpentercnt,
        ' which is only set to True here.
        Dim tmpentercnt As Long

        ' When the refresh box is ticked and ReportReload is already True, nothing is queried and
        ' the list keeps its current rows. ReportReload is ByRef, so setting it in the Else branch
        ' makes the caller's next refresh call take this skip path.
        If RefreshReport.Checked = True And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            Dim rsRep As New Recordset()
            Dim qryRep As String
            LableHading.Text = "Tax-Rate Wise Output Tax Details"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' BranchCheck stays empty for branch "ALL", and also when ReportBranchGroup is neither
            ' "ONE" nor "GROUP", so no seriescode filter is added. The Boolean passed to
            ' BranchSeriesCode is the only difference between the single-branch and group cases.
            Dim BranchCheck As String = ""
            If Not AppGlobals.ReportBranchName = "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    BranchCheck = BranchCheck & " and seriescode in (" & BranchSeriesCode(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    BranchCheck = BranchCheck & " and seriescode in (" & BranchSeriesCode(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 60, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Taxable Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("CGST Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("SGST Amt", 150, HorizontalAlignment.Right)

            Dim rowstr(16) As String

            calculatecolumnwidth("TaxRateWiseOutputTaxdet", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' ReportFilters(0) and (1) are the from and to dates. They are shown through vDateAD
            ' for AD-dated companies, otherwise as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                Lbl_Header4.Text = "Date From : " & vDateAD(ReportFilters(0)) & " To : " & vDateAD(ReportFilters(1))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            ' The party name comes from a nested lookup: tran1.v1 for the same vchcode gives a
            ' master1 code, whose name is returned as pname.
            qryRep = "  select dated,vchcode,vchno,vchtype,seriescode,(select name from master1 as m where m.code=(select v1 from tran1 as t where t.vchcode=gstsummary.vchcode)) as pname ,"
            ' Each sum is multiplied by -1, so a stored total of -180.00 is listed as 180.00 and a
            ' positive stored total would appear negative.
            qryRep = qryRep & " sum((igstamt) * -1) as igamt"
            qryRep = qryRep & ",(sum(cgstamt) *-1) as cgamt"
            qryRep = qryRep & ",(sum(sgstamt)* -1) as sgamt"
            qryRep = qryRep & ",(sum(taxamt) * -1) as txamt "
            ' Both date bounds are inclusive. BranchCheck already begins with " and", so it can be
            ' appended directly after the date condition.
            qryRep = qryRep & " from gstsummary where dated>=" & GetSQLDateNew(CDate(ReportFilters(0)), 0, False) & " and dated<=" & GetSQLDateNew(CDate(ReportFilters(1)), 0, False) & BranchCheck
            ' Val reads the leading number of the rate filter and Str turns it back into text with
            ' a leading space for positive values, e.g. "18%" gives Val 18 and Str " 18". Only
            ' voucher types 9 and 3 are included.
            qryRep = qryRep & " and vchtype in (9,3) and taxrate = " & Str(Val(ReportFilters(2)))
            ' Grouping by voucher columns collapses all gstsummary rows of one voucher at this
            ' rate into a single list row.
            qryRep = qryRep & " group by  dated,vchcode,vchno,vchtype,seriescode "
            qryRep = qryRep & " order by dated "
            Dim liitm As ListViewItem
            tmpentercnt = 1

            rsRep = QueryExecutor.RunSqlQueryReturn(qryRep, 1)
            ' An empty result adds no rows, but the columns and header labels are already in
            ' place.
            If rsRep.RecordCount > 0 Then
                Do While Not rsRep.EOF
                    ' Abort is polled once per row; rows added before the abort stay in the list.
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    ' Progress is the 1-based row number over the total. For example, with 12
                    ' records, row 1 gives 1/12*100 (about 8.3) and row 12 gives 100.
                    PrgressBar.Value = tmpentercnt / rsRep.RecordCount * 100
                    tmpentercnt = tmpentercnt + 1
                    ' rowstr is reused for every row, so slots 0 to 10 are blanked first to stop
                    ' values from the previous record leaking into this one.
                    rowstr(0) = "" : rowstr(1) = "" : rowstr(2) = "" : rowstr(3) = "" : rowstr(4) = "" : rowstr(5) = ""
                    rowstr(6) = "" : rowstr(7) = "" : rowstr(8) = "" : rowstr(9) = "" : rowstr(10) = ""
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                        rowstr(0) = vDateAD(rsRep.Fields("dated").Value)
                    Else
                        rowstr(0) = Format(rsRep.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    rowstr(1) = MasterData.Vchtype2ShortName(rsRep.Fields("vchtype").Value)
                    rowstr(2) = Trim(rsRep.Fields("vchno").Value)
                    rowstr(3) = rsRep.Fields("pname").Value

                    rowstr(4) = gchange(rsRep.Fields("txamt").Value, 2)

                    ' Footer slots 4 to 7 line up with list columns 4 to 7. A blank slot becomes 0
                    ' so CDbl does not fail, and the running sum is passed back through gchange
                    ' with 2 after each row.
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = gchange(CDbl(Throw_Total_Footer(4)) + CDbl(rsRep.Fields("txamt").Value), 2)
                    rowstr(5) = gchange(rsRep.Fields("igamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = gchange(CDbl(Throw_Total_Footer(5)) + CDbl(rsRep.Fields("igamt").Value), 2)
                    rowstr(6) = gchange(rsRep.Fields("cgamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                    Throw_Total_Footer(6) = gchange(CDbl(Throw_Total_Footer(6)) + CDbl(rsRep.Fields("cgamt").Value), 2)
                    rowstr(7) = gchange(rsRep.Fields("sgamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = gchange(CDbl(Throw_Total_Footer(7)) + CDbl(rsRep.Fields("sgamt").Value), 2)
                    liitm = New ListViewItem(rowstr)
                    ' Tag holds vchcode, vchtype and seriescode each followed by ";". For example,
                    ' voucher 501 of type 9 in series 3 gives "501;9;3;".
                    liitm.Tag = rsRep.Fields("vchcode").Value & ";" & rsRep.Fields("vchtype").Value & ";" & rsRep.Fields("seriescode").Value & ";"
                    MastList.Items.Add(liitm)
                    rsRep.MoveNext()
                Loop
            End If
        End If

        ' Both the skip path and the load path reach this point, so the flags end True and the
        ' progress bar hidden whether the report was built, aborted early or skipped. DoEvents
        ' lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    Public Sub loadMasterApproval(ByRef LableHading As Label, ByRef Lable11 As Label, ByRef PrgressBar As ProgressBar, _
                          ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                          ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                          ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                          ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                          ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                          ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                          ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local progress counter, separate from AppGlobals.tmpentercnt.
        Dim tmpentercnt As Long
        If RefreshReport.Checked = True And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            Dim rsRep As New Recordset()
            Dim qryRep As String = Nothing
            ' ReportFilters(1) is the approval-state choice. It drives the heading, whether
            ' checkboxes show, the query and part of the status text.
            If ReportFilters(1) = "To Be Approved" Then
                LableHading.Text = "Master to be Approved"
            ElseIf ReportFilters(1) = "To Be Verified" Then
                LableHading.Text = "Master to be Verified"
            Else
                LableHading.Text = "Voucher/Master Approval/Verification"
            End If
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Master Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Master Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Master Group", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Op. Balance", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Created by", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            Dim rowstr(16) As String

            calculatecolumnwidth("MasterApproval", MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Checkboxes appear only for the two pending states, so rows can be ticked only in
            ' those lists.
            If ReportFilters(1) = "To Be Approved" Or ReportFilters(1) = "To Be Verified" Then

                MastList.CheckBoxes = True
            Else
                MastList.CheckBoxes = False
            End If
            ' All branches select account and item masters (mastertype 2 or 6) and differ only in
            ' the g1 value they filter on. "To Be Approved" lists g1=2 rows, which the status code
            ' below labels "Verified".
            If ReportFilters(1) = "To Be Approved" Then
                qryRep = "select code,name,mastertype,g1,v12,parentgrp from master1 as m where m.mastertype in(2,6) and m.g1=2"
            ElseIf ReportFilters(1) = "Verifed" Then
                qryRep = "select code,name,mastertype,g1,v12,parentgrp from master1 as m where m.mastertype in(2,6) and m.g1=2"
            ElseIf ReportFilters(1) = "Approved" Then
                qryRep = "select code,name,mastertype,g1,v12,parentgrp from master1 as m where m.mastertype in(2,6) and m.g1=3"
            ElseIf ReportFilters(1) = "To Be Verified" Then
                qryRep = "select code,name,mastertype,g1,v12,parentgrp from master1 as m where m.mastertype in(2,6) and m.g1=1"
            ElseIf ReportFilters(1) = "Approval Not Required" Then
                qryRep = "select code,name,mastertype,g1,v12,parentgrp from master1 as m where m.mastertype in(2,6) and m.g1=0"
            End If
            Dim liitm As ListViewItem
            rsRep = QueryExecutor.RunSqlQueryReturn(qryRep, 1)
            tmpentercnt = 1

            If rsRep.RecordCount > 0 Then
                Do While Not rsRep.EOF
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    PrgressBar.Value = tmpentercnt / rsRep.RecordCount * 100
                    tmpentercnt = tmpentercnt + 1
                    ' For each master, the first mastervchapproval row with the same code supplies
                    ' the creator and creation time. A separate recordset is opened for every
                    ' master row.
                    qryRep = "select top 1 t1 as addedby,t2 as addedtime from mastervchapproval as m where m.code=" & rsRep.Fields("code").Value & ""
                    Dim rsRep2 As New Recordset()
                    rsRep2 = QueryExecutor.RunSqlQueryReturn(qryRep, 1)
                    If rsRep2.RecordCount > 1 Then
                        Do While Not rsRep2.EOF

                            rowstr(0) = "" : rowstr(1) = "" : rowstr(2) = "" : rowstr(3) = "" : rowstr(4) = "" : rowstr(5) = ""
                            rowstr(6) = "" : rowstr(7) = "" : rowstr(8) = "" : rowstr(9) = "" : rowstr(10) = ""
                            ' Any mastertype other than 2 is shown as "Item"; the query only
                            ' returns 2 or 6.
                            If rsRep.Fields("mastertype").Value = 2 Then
                                rowstr(0) = "Account"
                            Else
                                rowstr(0) = "Item"
                            End If
                            rowstr(1) = rsRep.Fields("name").Value
                            rowstr(2) = MasterData.MasterCode2Name(rsRep.Fields("parentgrp").Value)
                            ' The opening balance in v12 is converted for display by
                            ' ammounttranslation, which also receives Lable11.
                            rowstr(3) = ammounttranslation(rsRep.Fields("v12").Value, Lable11)
                            ' g1 maps to status text as 0 "Not Required", 2 "Verified" and 3
                            ' "Approved". For g1=1 the text is "UnApproved" only under the "To Be
                            ' Approved" filter and "UnVerified" otherwise. Any other g1 leaves the
                            ' Status column blank.
                            If rsRep.Fields("g1").Value = 1 Then
                                If ReportFilters(1) = "To Be Approved" Then
                                    rowstr(4) = "UnApproved"
                                Else
                                    rowstr(4) = "UnVerified"
                                End If
                            ElseIf rsRep.Fields("g1").Value = 2 Then
                                rowstr(4) = "Verified"
                            ElseIf rsRep.Fields("g1").Value = 3 Then
                                rowstr(4) = "Approved"
                            ElseIf rsRep.Fields("g1").Value = 0 Then
                                rowstr(4) = "Not Required"
                            End If

                            rowstr(5) = rsRep2.Fields("addedby").Value
                            rowstr(6) = rsRep2.Fields("addedtime").Value

                            liitm = New ListViewItem(rowstr)
                            ' Tag is the master code followed by ";", e.g. "1045;", for the caller
                            ' to split.
                            liitm.Tag = rsRep.Fields("code").Value & ";"
                            MastList.Items.Add(liitm)
                            rsRep2.MoveNext()
                        Loop
                    Else
                        ' This branch adds exactly one row per master whatever the lookup
                        ' returned.
                        rowstr(0) = "" : rowstr(1) = "" : rowstr(2) = "" : rowstr(3) = "" : rowstr(4) = "" : rowstr(5) = ""
                        rowstr(6) = "" : rowstr(7) = "" : rowstr(8) = "" : rowstr(9) = "" : rowstr(10) = ""
                        If rsRep.Fields("mastertype").Value = 2 Then
                            rowstr(0) = "Account"
                        Else
                            rowstr(0) = "Item"
                        End If
                        rowstr(1) = rsRep.Fields("name").Value
                        rowstr(2) = MasterData.MasterCode2Name(rsRep.Fields("parentgrp").Value)
                        rowstr(3) = ammounttranslation(rsRep.Fields("v12").Value, Lable11)
                        If rsRep.Fields("g1").Value = 1 Then
                            If ReportFilters(1) = "To Be Approved" Then
                                rowstr(4) = "UnApproved"
                            Else
                                rowstr(4) = "UnVerified"
                            End If
                        ElseIf rsRep.Fields("g1").Value = 2 Then
                            rowstr(4) = "Verified"
                        ElseIf rsRep.Fields("g1").Value = 3 Then
                            rowstr(4) = "Approved"
                        ElseIf rsRep.Fields("g1").Value = 0 Then
                            rowstr(4) = "Not Required"
                        End If

                        ' The creator columns are filled only when the lookup found a row;
                        ' otherwise they stay blank from the reset above.
                        If rsRep2.RecordCount > 0 Then
                            rowstr(5) = rsRep2.Fields("addedby").Value
                            rowstr(6) = rsRep2.Fields("addedtime").Value
                        End If

                        liitm = New ListViewItem(rowstr)
                        liitm.Tag = rsRep.Fields("code").Value & ";"
                        MastList.Items.Add(liitm)
                    End If
                    ' The per-master lookup recordset is closed before moving on, so one is not
                    ' left open for every row.
                    rsRep2.Close()


                    rsRep.MoveNext()
                Loop
            End If
        End If

        ' This step runs after both the skip and load paths, leaving both flags True and the
        ' progress bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
