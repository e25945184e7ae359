' Builds a quarterly purchase report for the items of one master group, with one ListView row per
' item showing quantity, and optionally amount, for each financial quarter plus totals. The outer
' recordset lists the items under the group named in ReportFilters(6). For each item, a second
' query sums tran2 purchase lines by month, and the inner loop folds those sums into quarters
' counted from AppGlobals.Comp_BooksFrom. Every exit, whether normal or aborted, passes through
' LoopEnabling.
Partial Public Class MixReport

    Public Sub loadPurchaseItemGroupWiseStandardQuarterly2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim DatabaseModel As String = DatabaseHandles.ActiveModel
        Dim ReportRecordCounter As Long
        ' When the refresh box is ticked and a load already ran, querying is skipped and only the
        ' closing steps run; otherwise ReportReload is set so the next such call takes this
        ' shortcut.
        If RefreshReport.Checked = True And ReportReload = True Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo LoopEnabling
        End If
        ReportReload = True
        LableHading.Text = "Standard - Quarterly"

        Dim jk As String

        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        'Display Column Headers
        Dim nummonth As Object()
        Dim nummonth2 As Object()
        ReDim nummonth(12)
        ReDim nummonth2(12)
        'Month names and numbers of the financial year
        Dim mft As Date = AppGlobals.Comp_BooksFrom
        For i = 0 To 11
            nummonth(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, mft))), 1, 3)
            nummonth2(i) = Month(DateAdd(DateInterval.Month, i, mft))
        Next

        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Q1 Qty.", 100, HorizontalAlignment.Right)
        ' Each amount column follows its quantity column, matching the alternating datastring
        ' slots filled when ReportFilters(3) is "Y".
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q2 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q3 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Q4 Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Amt.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Total Amt ", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ApplyColumnLayout("PurchaseItemGroupWiseStandardQuarterly2", MastList)

        'Display DATA
        Dim datastring As String() = New String(12) {}
        Dim itm As New ListViewItem

        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ReportFilters(0) decides whether purchases are narrowed to the master named in
        ' ReportFilters(1), matched against mastercode2 below.
        If ReportFilters(0) = "N" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(6) & " , All MC "
        Else
            Lbl_Header2.Text = "All Groups , MC : " & ReportFilters(1)
        End If
        Lbl_Header5.Text = "Selected"

        ' Items are master1 rows of type 6 whose parent is the code of the group in
        ' ReportFilters(6); each drives one pass of the loop below.
        jk = "select code, name from master1 where mastertype=6 and parentgrp=" & MasterData.MasterName2Code(CStr(ReportFilters(6)), 5, 0) & ""
        Dim rs As New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(jk, 1)
        ReportRecordCounter = 1
        Do While Not rs.EOF

            jk = "select * from ( select "
            ' The Acc_Model month expression has no alias, so the loop reads the month by position
            ' through Fields(0) rather than by name.
            If DatabaseModel = "Acc_Model" Then
                jk += " DatePart('m',dated)"
            Else
                jk = jk + " DatePart(M,dated) as month"
            End If
            jk += ",mastercode1,sum(v145) as qty,sum(v146) as altqty ,sum(v147) as subqty,sum(v151) as amt"
            jk += " , (select name from master1 where code=tran2.mastercode1) as itemname"

            jk += " , (select name from master1 where code=tran2.v4) as mainunit "
            jk += " , (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit "
            jk += " , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit "

            jk += " from tran2"
            ' Only lines with vchtype 2 and trantype 1 for the current item are summed, one row
            ' per month and v4 unit.
            jk = jk & " where vchtype=2 and trantype=1 and mastercode1 in (" & rs("code").Value & ") "
            If ReportFilters(0) = "Y" Then
                jk += " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 11, 0) & ")"
            End If
            If DatabaseModel = "Acc_Model" Then
                jk += " group by DatePart('m',dated) ,mastercode1 ,v4 "
            Else
                jk += " group by DatePart(M,dated) ,mastercode1 ,v4 "
            End If
            jk += " ) as v order by mastercode1 "

            Dim rs3 As New ADODB.Recordset
            rs3 = QueryExecutor.RunSqlQueryReturn(jk, 1)

            ' GroupCode is reset to the sentinel for every item, so the first monthly row clears
            ' datastring and the accumulators; later rows keep adding to the same totals.
            Dim GroupCode As Long = 999999999999999999
            Dim grpqty, grpamt, grpsubqty, grpsubamt, grpaltqty, grpaltamt, grptd, grptda, groupTotalQty, groupTotalAmt As Double
            ReportRecordCounter = 1
            If rs3.RecordCount <> 0 Then
                Do While Not rs3.EOF
                    ' The closing block leaves reportAbort True, so the caller must clear it
                    ' before this runs or the first row jumps straight to the exit.
                    If CompanyInfo.reportAbort Then
                        rs3.Close()
                        GoTo LoopEnabling
                    End If
                    ' The counter restarts per item, so the bar fills once per item; with 3
                    ' monthly rows the first gives 1/3*100 = 33.33, stored as 33.
                    Dim pp As Integer = (ReportRecordCounter / rs3.RecordCount) * 100
                    PrgressBar.Value = pp
                    ReportRecordCounter += 1
                    If GroupCode = 999999999999999999 Or GroupCode <> rs("code").Value Then
                        If GroupCode <> 999999999999999999 Then
                            MastList.Items.Add(itm)
                        End If
                        datastring(0) = ""
                        datastring(1) = ""
                        datastring(2) = ""
                        datastring(3) = ""
                        datastring(4) = ""
                        datastring(5) = ""
                        datastring(6) = ""
                        datastring(7) = ""
                        datastring(8) = ""
                        datastring(9) = ""
                        datastring(10) = ""
                        datastring(11) = ""
                        grpqty = 0
                        grpaltqty = 0
                        grpsubqty = 0
                        grptd = 0
                        grpamt = 0
                        grpaltamt = 0
                        grpsubamt = 0
                        grptda = 0
                        groupTotalQty = 0
                        groupTotalAmt = 0
                    End If
                    If GroupCode <> rs("code").Value Then
                        datastring(0) = rs("name").Value
                        datastring(1) = rs3("mainunit").Value
                    End If
                    ' The month is matched against three consecutive nummonth2 slots to pick its
                    ' quarter; with an April start, month 2 matches slot 10 and goes into grptd
                    ' and grptda (Q4).
                    If rs3.Fields(0).Value = nummonth2(0) Or rs3.Fields(0).Value = nummonth2(1) Or rs3.Fields(0).Value = nummonth2(2) Then

                        grpqty = grpqty + rs3.Fields("qty").Value
                        groupTotalQty = groupTotalQty + rs3.Fields("qty").Value
                        grpamt = grpamt + rs3.Fields("amt").Value
                        groupTotalAmt = groupTotalAmt + rs3.Fields("amt").Value

                    ElseIf rs3.Fields(0).Value = nummonth2(3) Or rs3.Fields(0).Value = nummonth2(4) Or rs3.Fields(0).Value = nummonth2(5) Then

                        grpaltqty = grpaltqty + rs3.Fields("qty").Value
                        groupTotalQty = groupTotalQty + rs3.Fields("qty").Value
                        grpaltamt = grpaltamt + rs3.Fields("amt").Value
                        groupTotalAmt = groupTotalAmt + rs3.Fields("amt").Value

                    ElseIf rs3.Fields(0).Value = nummonth2(6) Or rs3.Fields(0).Value = nummonth2(7) Or rs3.Fields(0).Value = nummonth2(8) Then

                        grpsubqty = grpsubqty + rs3.Fields("qty").Value
                        groupTotalQty = groupTotalQty + rs3.Fields("qty").Value
                        grpsubamt = grpsubamt + rs3.Fields("amt").Value
                        groupTotalAmt = groupTotalAmt + rs3.Fields("amt").Value

                    ElseIf rs3.Fields(0).Value = nummonth2(9) Or rs3.Fields(0).Value = nummonth2(10) Or rs3.Fields(0).Value = nummonth2(11) Then

                        grptd = grptd + rs3.Fields("qty").Value
                        groupTotalQty = groupTotalQty + rs3.Fields("qty").Value
                        grptda = grptda + rs3.Fields("amt").Value
                        groupTotalAmt = groupTotalAmt + rs3.Fields("amt").Value

                    End If

                    ' Zero quarters stay blank while the total slots are always written; if
                    ' ReportFilters(3) is neither "Y" nor "N", no figures are written at all.
                    If ReportFilters(3) = "Y" Then
                        If grpqty <> 0 Then datastring(2) = FormatFigure(grpqty, 2)
                        If grpamt <> 0 Then datastring(3) = FormatFigure(grpamt, 2)

                        If grpaltqty <> 0 Then datastring(4) = FormatFigure(grpaltqty, 2)
                        If grpaltamt <> 0 Then datastring(5) = FormatFigure(grpaltamt, 2)

                        If grpsubqty <> 0 Then datastring(6) = FormatFigure(grpsubqty, 2)
                        If grpsubamt <> 0 Then datastring(7) = FormatFigure(grpsubamt, 2)

                        If grptd <> 0 Then datastring(8) = FormatFigure(grptd, 2)
                        If grptda <> 0 Then datastring(9) = FormatFigure(grptda, 2)

                        datastring(10) = FormatFigure(groupTotalQty, 2)
                        datastring(11) = FormatFigure(groupTotalAmt, 2)

                    ElseIf ReportFilters(3) = "N" Then
                        If grpqty <> 0 Then datastring(2) = FormatFigure(grpqty, 2)
                        If grpaltqty <> 0 Then datastring(3) = FormatFigure(grpaltqty, 2)
                        If grpsubqty <> 0 Then datastring(4) = FormatFigure(grpsubqty, 2)
                        If grptd <> 0 Then datastring(5) = FormatFigure(grptd, 2)

                        datastring(6) = FormatFigure(groupTotalQty, 2)
                    End If

                    ' A fresh item is built from the running datastring on each row, so the one
                    ' left after the last row holds the complete quarterly sums.
                    itm = New ListViewItem(datastring)
                    ' The Tag stores the item name and the values of ReportFilters(1) and
                    ' ReportFilters(3) as a semicolon-separated string headed ItemPurchaseTrans.
                    itm.Tag = "ItemPurchaseTrans;" & MasterData.MasterCode2Name(CLng(rs3("mastercode1").Value)) & ";" & "ALL" & ";" & ";" & ";" & "ONE" & ";" & ReportFilters(1) & ";" & "NAME" & ";" & "MAIN" & ";" & ReportFilters(3) & ";" & ReportFilters(3) & ";"
                    GroupCode = rs("code").Value
                    If GroupCode = 999999999999999999 Or GroupCode <> rs("code").Value Then
                        MastList.Items.Add(itm)
                    End If
                    rs3.MoveNext()
                Loop
                ' The item built from the last monthly row is added here, once per item with
                ' purchases; items without rows add nothing.
                MastList.Items.Add(itm)
            End If
            rs3.Close()
            rs.MoveNext()
        Loop
LoopEnabling:
        ' Reached after the last item and through the abort and refresh jumps; both flags are set,
        ' the bar is hidden and pending UI messages run.
        CompanyInfo.tmpentercnt = True
        CompanyInfo.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        ' A jump can leave rs open, so it is closed only when its state reports open.
        If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
    End Sub
End Class
