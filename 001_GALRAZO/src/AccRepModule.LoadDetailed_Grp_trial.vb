' Builds a grouped, detailed trial balance into a ListView from the `master1` groups (and
' optionally accounts), one row per record with a non-zero balance. The method reads positional
' entries from `ReportFilters` to choose the date range, header text and SQL, then fetches each
' row's four amounts from `Groupvalue` or `AccountValue`. It accumulates column totals in the
' caller's `Throw_Total_Footer` array. `ReportState.reportAbort` and `ReportState.tmpentercnt` are
' shared flags: the row loop stops as soon as `reportAbort` is True, and both flags are set True
' on completion.
Imports ADODB
Imports System.Math

Partial Public Class AccRepModule

    Public Sub LoadDetailed_Grp_trial(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, Optional ByVal newmastertype As String = "")
        Dim D1() As String

        'Code moved to top to identify report refresh location
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting this makes the next call with refresh ticked take the stop branch above.
            ReportReload = True
            LableHading.Text = "Trial Balance (Grouped Detailed)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            FooterLableVisible(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim Recordset1 As New ADODB.Recordset
            ' A non-empty `newmastertype` switches the report to groups plus accounts under one
            ' parent group, which adds a Type column and shifts every amount column right by one.
            If Len(Trim(newmastertype)) > 0 Then
                MastList.Columns.Add("Account/Group Name", 310, HorizontalAlignment.Left)
                MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Group Name", 310, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Opening Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Balance", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Balance", 200, HorizontalAlignment.Right)
            AutoColumnWidth(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            AddColumnHeadingsOrder("ClosingTrialDetailed", MastList)
            Dim D2(6) As String
            ' SQL fragment for `mastertype`: 1 alone lists groups only, while 1 and 2 add
            ' accounts; the loop treats 1 as a group and anything else as an account.
            Dim Mastertypeflt As String = " = 1 "
            If Len(Trim(newmastertype)) > 0 Then
                Mastertypeflt = "  in (1,2) "
            End If
            ' `ReportFilters` is positional: 0 is the mode, 1 and 3 are the month bounds, 2 and 4
            ' are the dates, 5 is the group scope and 7 is the parent group name.
            If ReportFilters(0) = "Date-Wise" Then
                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                    Lbl_Header5.Text = "From : " & AD2BS(CDate(ReportFilters(2))) & " To : " & AD2BS(CDate(ReportFilters(4)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
                End If
            Else
                Lbl_Header5.Text = "Month From : " & ReportFilters(1) & " To : " & ReportFilters(3)
            End If
            If Len(Trim(newmastertype)) > 0 Then
                Lbl_Header4.Text = "Group : " & ReportFilters(7)
            Else
                Lbl_Header4.Text = ReportFilters(5)
            End If
            Dim Selectgrp1 As String
            If Len(Trim(newmastertype)) > 0 Then
                ' The parent code is looked up from the name in filter 7 and concatenated into the
                ' SQL; `order by m1.mastertype` puts groups before accounts.
                Selectgrp1 = " select m1.code,parentgrp,m1.mastertype, name from master1 as m1 " & _
                                            " left join master2 on  master2.code = m1.code where m1.mastertype " & Mastertypeflt & _
                                            "  and master2.v16 =0  and parentgrp = " & MasterData.MasterName2Code(ReportFilters(7), 1, 0) & _
                                            "  order by m1.mastertype,name"
            Else
                If ReportFilters(5) = "Only Primary Group" Then
                    Selectgrp1 = " select code,parentgrp,mastertype, name from master1 where mastertype=1 and parentgrp=0 order by name"
                Else
                    Selectgrp1 = " select code,parentgrp,mastertype, name from master1 where mastertype=1  order by name"
                End If
            End If
            Recordset1 = QueryExecutor.RunSqlQueryReturn(Selectgrp1, 1)
            ProgressCounter = 1
            Dim d_Datef, d_DateT As Date
            If ReportFilters(0) = "Date-Wise" Then
                d_Datef = CType(ReportFilters(2), Date)
                d_DateT = CType(ReportFilters(4), Date)
            Else
                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                    ' In month mode the start is one day after the helper's value, so the range
                    ' begins the day after that date.
                    d_Datef = DateAdd(DateInterval.Day, 1, BS2AD(MthCsPLFrom(ReportFilters(1))))
                    d_DateT = BS2AD(MthCePLTo(ReportFilters(3)))
                Else
                    'Change on 14/01/2015 to get correct entries before and from
                    d_Datef = DateAdd(DateInterval.Day, 1, CDate(MthCsFrom(ReportFilters(1))))
                    d_DateT = DateAdd(DateInterval.Day, -1, CDate(MthCEFrombck(ReportFilters(3))))
                End If

            End If

            D1 = New String(10) {}
            Dim debitcurrency As Double
            Dim creditcurrency As Double
            Dim debitbasecurrency As Double
            Dim creditbasecurrency As Double
            Dim cntindex As Integer
            MastList.BeginUpdate()
            While Not Recordset1.EOF
                ' The loop assumes `reportAbort` was cleared before this call, because nothing
                ' here resets it; if it is True on entry, the loop exits at the first row. Calling
                ' `EndUpdate` before returning keeps the list from staying frozen, but the totals
                ' are not aligned on this path.
                If ReportState.reportAbort Then
                    MastList.EndUpdate()
                    Recordset1.Close()
                    Return
                End If
                ' Because the counter starts at 1, the last row reaches 100. For example, row 3 of
                ' 40 gives 7.5, which the Integer `Value` rounds to 8.
                PrgressBar.Value = ProgressCounter / Recordset1.RecordCount * 100
                ProgressCounter += 1
                D2(0) = "" : D2(1) = "" : D2(2) = ""
                D2(3) = "" : D2(4) = ""
                cntindex = 0
                debitcurrency = 0.0
                creditcurrency = 0.0
                debitbasecurrency = 0.0
                creditbasecurrency = 0.0
                If (Recordset1.Fields("mastertype").Value = 1) Then
                    ' The helper returns a `;`-separated string whose first four fields are parsed
                    ' into Doubles below.
                    D1 = Split(Groupvalue(Recordset1.Fields("code").Value, d_DateT, Recordset1.Fields("parentgrp").Value, True, d_Datef), ";")
                Else
                    D1 = Split(AccountValue(Recordset1.Fields("code").Value, d_DateT, Recordset1.Fields("parentgrp").Value, True, d_Datef), ";")
                End If
                ' Field 1 fills the first amount column, field 3 the second, field 2 the third and
                ' field 0 the last, in the order they are written to `D2`.
                creditbasecurrency = D1(0)
                debitcurrency = D1(1)
                debitbasecurrency = D1(2)
                creditcurrency = D1(3)

                ' Rows whose four amounts are all zero produce no list item and add nothing to the
                ' totals.
                If Not (debitcurrency = 0 And creditcurrency = 0 And debitbasecurrency = 0 And creditbasecurrency = 0) Then
                    ' `cntindex` places the name at 0 and the optional type at 1. Amounts land at
                    ' 1–4 or 2–5, and `Throw_Total_Footer` uses the same index so each total sits
                    ' under its column.
                    D2(cntindex) = Recordset1.Fields("name").Value
                    cntindex += 1
                    If Len(Trim(newmastertype)) > 0 Then
                        If Recordset1.Fields("mastertype").Value = 1 Then
                            D2(cntindex) = "Grp"
                        Else
                            D2(cntindex) = "Acc"
                        End If
                        cntindex += 1
                    End If

                    ' The first and last amounts go through `UpdateDoubleValues` with `Label11`,
                    ' while the middle two are formatted directly to the currency decimal places.
                    D2(cntindex) = UpdateDoubleValues(debitcurrency, Label11)
                    ' A blank total is treated as 0 so the addition is numeric. For example, a
                    ' blank total plus 150.5 becomes 150.5 formatted, and the next row adds to
                    ' that string.
                    If Len(Trim(Throw_Total_Footer(cntindex))) = 0 Then Throw_Total_Footer(cntindex) = 0
                    Throw_Total_Footer(cntindex) = FormatAmount2(Throw_Total_Footer(cntindex) + debitcurrency, DefaultInfoSettings.CurrencyDecimalPlace)
                    cntindex += 1

                    D2(cntindex) = FormatAmount2(creditcurrency, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cntindex))) = 0 Then Throw_Total_Footer(cntindex) = 0
                    Throw_Total_Footer(cntindex) = FormatAmount2(Throw_Total_Footer(cntindex) + creditcurrency, DefaultInfoSettings.CurrencyDecimalPlace)
                    cntindex += 1

                    D2(cntindex) = FormatAmount2(debitbasecurrency, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cntindex))) = 0 Then Throw_Total_Footer(cntindex) = 0
                    Throw_Total_Footer(cntindex) = FormatAmount2(Throw_Total_Footer(cntindex) + debitbasecurrency, DefaultInfoSettings.CurrencyDecimalPlace)
                    cntindex += 1

                    D2(cntindex) = UpdateDoubleValues(creditbasecurrency, Label11)
                    If Len(Trim(Throw_Total_Footer(cntindex))) = 0 Then Throw_Total_Footer(cntindex) = 0
                    Throw_Total_Footer(cntindex) = FormatAmount2(Throw_Total_Footer(cntindex) + creditbasecurrency, DefaultInfoSettings.CurrencyDecimalPlace)

                    cntindex += 1

                    AddListViewItems(MastList, D2, 0, 1, 1, 1, Recordset1.Fields("code").Value)
                    Dim lvwItm As ListViewItem
                    lvwItm = New ListViewItem(D2)
                    ' The Tag carries `;`-separated drill-down data. Groups get a fixed key, every
                    ' report filter and the name, so the drill-down can rebuild this report for
                    ' that group.
                    If Recordset1.Fields("mastertype").Value = 1 Then
                        lvwItm.Tag = "ClosingTrialDetailed1" & ";"
                        For y As Integer = 0 To ReportFilters.Count - 1
                            lvwItm.Tag = lvwItm.Tag & ReportFilters(y) & ";"
                        Next
                        lvwItm.Tag = lvwItm.Tag & Recordset1.Fields("name").Value & ";"
                    Else
                        ' Accounts get a different fixed key, the account name, this run's from
                        ' and to dates, then a fixed sequence of option values.
                        lvwItm.Tag = "Rep5026;" & Recordset1.Fields("Name").Value & ";" & d_Datef & ";" & d_DateT & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    End If
                    MastList.Items.Add(lvwItm)
                End If
                Recordset1.MoveNext()
            End While
            Recordset1.Close()
            ' `AutoalignSubTotals` returns a replacement footer array, which reaches the caller
            ' through `ByRef`.
            Throw_Total_Footer = AutoalignSubTotals(MastList, Throw_Total_Footer)
            MastList.EndUpdate()
            ' On completion both flags are raised, the same state the stop branch sets, so later
            ' row loops stop unless the flags are reset elsewhere.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
