' Builds a trial balance for one account group as of a date. It shows one row per direct subgroup,
' carrying the summed balance of that subgroup's accounts, then one row per account directly under
' the group. Each figure goes into the Debit or Credit column by its sign and is added to footer
' totals. Subgroup rows come from a rec1/rec2 nested loop and account rows from a separate rec3
' pass. Both passes share RowContents, Throw_Total_Footer and the ReportState flags.
Imports System.Text.RegularExpressions
Imports ADODB
Imports System.Math
Imports System.Drawing.Image
Imports System.Drawing.Printing
Imports System.Management

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the group name or alias, 1 is the as-on date, 2 is a
    ''' column expression for account names, and 3 is "Y" to keep zero-balance rows.
    ''' Throw_Total_Footer slots 2 and 3 hold running debit and credit totals as strings.
    ''' </summary>
    Public Sub LoadGroup_Opening_Hierar_Bal(ByRef LableHading As Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, _
                                  ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                  ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                  ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                  ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                                  ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                                  ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' The first call finds ReportReload false, sets it true and builds the report. A later
        ' call with the refresh box checked finds it true and only sets the end flags and hides
        ' the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Trial Balance"

        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

        Call Populate_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim rec1 As New ADODB.Recordset
        'Headder
        MastList.Columns.Add("Account/Group Detail", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit Balance", 280, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 280, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call VISIBLE_FALSE_COLUMNS("GrpOpenHierarBal", MastList)
        Dim TmpQry As String
        Dim RowContents(10) As String
        Dim LIstRow As ListViewItem
        Call Populate_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' This assignment runs after the second Populate_Header_Footer call, so it replaces
        ' whatever that call wrote to this label, and the date line below does the same for header
        ' 5.
        Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(0)

        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "Report as on : " & MIS_Date(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        TmpQry = " select code, name  "
        TmpQry = TmpQry & " from master1 "
        ' Single quotes are doubled so names such as O'Neil stay valid SQL. Matching on name or
        ' alias takes the child groups of every group that matches either field.
        TmpQry = TmpQry & " where mastertype=1 and parentgrp in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "') )"


        rec1 = QueryExecutor.RunSqlQueryReturn(TmpQry, 1)



        Dim Totbal As Object = 0
        Dim TmpQry1 As String
        Dim GrpMastCode As String
        Dim curopandbal As Object
        ' Progress starts at 1, so with 4 subgroups the bar reads 25, 50, 75 and then 100.
        ProgressCounter = 1
        Do While Not rec1.EOF
            ' An abort leaves the rows added so far in the list and skips the account pass and the
            ' final flag settings.
            If ReportState.reportAbort = True Then
                rec1.Close()
                Exit Sub
            End If
            PrgressBar.Value = ((ProgressCounter / rec1.RecordCount) * 100) : ProgressCounter = ProgressCounter + 1
            ' RowContents is reused for every row, so its cells are blanked here; otherwise an
            ' amount from the previous row could show in the wrong column.
            RowContents(0) = "" : RowContents(1) = "" : RowContents(2) = "" : RowContents(3) = "" : RowContents(4) = ""
            Totbal = 0
            Dim rec2 As New ADODB.Recordset
            ' The returned text is placed directly before " -1" inside IN, so it must be empty or
            ' end with a comma. For example, "12,15," gives in (12,15, -1 ), and an empty result
            ' leaves a valid in ( -1 ).
            GrpMastCode = GetGrpMasterCode(rec1.Fields("name").Value, False)
            TmpQry1 = " select code,v12 "
            ' This correlated subquery sums v3 over tran2 rows with trantype 0 dated on or before
            ' the as-on date. It yields NULL for an account with no such rows, and that case is
            ' handled below.
            TmpQry1 = TmpQry1 & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0" & " and dated <= " & FormatDate(CDate(ReportFilters.Item(1)), 0, False) & " "
            TmpQry1 = TmpQry1 & " group by mastercode1 ) as bal "
            TmpQry1 = TmpQry1 & " from master1 "
            TmpQry1 = TmpQry1 & " where mastertype=2 and parentgrp in (" & GrpMastCode & " -1 )"
            rec2 = QueryExecutor.RunSqlQueryReturn(TmpQry1, 1)

            Do While Not rec2.EOF
                If Not IsDBNull(rec2.Fields("bal").Value) Then
                    ' Only the summed bal goes through FormatAmount2 with the currency decimal
                    ' places; v12 is added as stored.
                    curopandbal = FormatAmount2(rec2.Fields("bal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    curopandbal = 0
                End If
                ' For two accounts with v12 100 and bal -300, and v12 50 and bal NULL, Totbal is
                ' 100 - 300 + 50 = -150. That shows as 150 in Debit Balance and adds 150 to footer
                ' slot 2.
                Totbal = Totbal + rec2.Fields("v12").Value + curopandbal

                rec2.MoveNext()
            Loop
            rec2.Close()

            ' With filter 3 set to "Y", a zero-total subgroup still gets a row with both amount
            ' cells blank and adds nothing to the footers. Otherwise zero totals are skipped.
            If ReportFilters.Item(3) = "Y" Then
                RowContents(0) = rec1.Fields("name").Value
                RowContents(1) = "Grp"
                If Totbal < 0 Then
                    RowContents(2) = FormatAmount2((Totbal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    ' An empty footer slot is seeded with 0 before CDbl reads it. The footer is
                    ' always kept to 2 places, whatever the currency decimal setting.
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Totbal * -1), 2) & ""
                ElseIf Totbal > 0 Then
                    RowContents(3) = FormatAmount2(Totbal, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(Totbal), 2) & ""
                End If
                LIstRow = New ListViewItem(RowContents)
                ' The Tag reuses this report's key with the subgroup name in the group position,
                ' then filters 1 to 3, all separated by semicolons.
                LIstRow.Tag = "GrpOpenHierarBal" & ";" & rec1.Fields("name").Value & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";"
                MastList.Items.Add(LIstRow)
            Else
                If Totbal <> 0 Then
                    RowContents(0) = rec1.Fields("name").Value
                    RowContents(1) = "Grp"
                    If Totbal < 0 Then
                        RowContents(2) = FormatAmount2((Totbal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Totbal * -1), 2) & ""
                    ElseIf Totbal > 0 Then
                        RowContents(3) = FormatAmount2(Totbal, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(Totbal), 2) & ""
                    End If
                    LIstRow = New ListViewItem(RowContents)
                    LIstRow.Tag = "GrpOpenHierarBal" & ";" & rec1.Fields("name").Value & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";"
                    MastList.Items.Add(LIstRow)
                End If
            End If
            rec1.MoveNext()
        Loop
        ' Account rows are appended after all subgroup rows, and their amounts go into the same
        ' footer totals.
        rec1.Close()
        Dim rec3 As New ADODB.Recordset
        Dim tmpquery2 As String
        Dim accopandbal As Object
        Dim Totbal2 As Object
        ' Filter 2 is concatenated into the SELECT as a raw column expression and aliased as nam,
        ' which becomes the displayed account name.
        tmpquery2 = " select code, " & ReportFilters.Item(2) & " as nam,v12 "
        tmpquery2 = tmpquery2 & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code   and trantype = 0 " & " and dated <= " & FormatDate(CDate(ReportFilters.Item(1)), 0, False) & "  "
        tmpquery2 = tmpquery2 & " group by mastercode1 ) as bal "
        tmpquery2 = tmpquery2 & " from master1 "
        ' Only accounts whose parentgrp is the selected group itself are read here; accounts
        ' inside subgroups were counted in the first pass.
        tmpquery2 = tmpquery2 & " where mastertype=2 and parentgrp in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' ))"

        rec3 = QueryExecutor.RunSqlQueryReturn(tmpquery2, 1)

        Do While Not rec3.EOF
            RowContents(0) = "" : RowContents(1) = ""
            RowContents(2) = "" : RowContents(3) = "" : RowContents(4) = ""
            If Not IsDBNull(rec3.Fields("bal").Value) Then
                accopandbal = FormatAmount2(rec3.Fields("bal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                accopandbal = 0
            End If
            ' For example, v12 of -40 and bal of 90 give Totbal2 = 50, which lands in Credit
            ' Balance and footer slot 3.
            Totbal2 = rec3.Fields("v12").Value + accopandbal
            If ReportFilters.Item(3) = "Y" Then
                RowContents(0) = rec3.Fields("nam").Value
                RowContents(1) = "Acc"
                If Totbal2 < 0 Then
                    RowContents(2) = FormatAmount2((Totbal2 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Totbal2 * -1), 2) & ""
                ElseIf Totbal2 > 0 Then
                    RowContents(3) = FormatAmount2(Totbal2, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(Totbal2), 2) & ""
                End If
                LIstRow = New ListViewItem(RowContents)
                ' Account rows carry the Rep5026 key with the account name looked up from its
                ' code, the same date and filter 2, a fixed "Single Account (Auto)" mode and six
                ' "N" flags.
                LIstRow.Tag = "Rep5026;" & MasterData.MasterCode2Name(rec3.Fields("code").Value) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & "Single Account (Auto)" & ";" & "N;N;N;N;N;N;"
                MastList.Items.Add(LIstRow)
            Else
                If Totbal2 <> 0 Then
                    RowContents(0) = rec3.Fields("nam").Value
                    RowContents(1) = "Acc"
                    If Totbal2 < 0 Then
                        RowContents(2) = FormatAmount2((Totbal2 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(Totbal2 * -1), 2) & ""
                    ElseIf Totbal2 > 0 Then
                        RowContents(3) = FormatAmount2(Totbal2, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(Totbal2), 2) & ""
                    End If
                    LIstRow = New ListViewItem(RowContents)
                    LIstRow.Tag = "Rep5026;" & MasterData.MasterCode2Name(rec3.Fields("code").Value) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & "Single Account (Auto)" & ";" & "N;N;N;N;N;N;"
                    MastList.Items.Add(LIstRow)
                End If
            End If

            rec3.MoveNext()

        Loop
        rec3.Close()
        ' These are the same end-of-report flag settings used by the early exit at the top, so
        ' both paths leave ReportState alike.
        ReportState.tmpentercnt = True : ReportState.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()

    End Sub


End Class
