' Builds the Debit Note Register in a ListView from one tran1 query filtered by the ReportFilters
' array, with one row per voucher line and optional narration rows. Each call either builds the
' report or, when RefreshReport is checked and a load has already run, only raises the abort flags
' and hides the progress bar. Columns are laid out first, then the SQL is composed, then rows are
' written in date, voucher-number and voucher-code order. The voucher code of the previous row
' decides whether a row starts a new voucher or continues one, and when narration rows for the
' finished voucher are emitted. The Amount column is totalled into Throw_Total_Footer, and
' UpdateTotaAtFooter receives that array at the end.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by index: 0 series name, 1 account mode, 2 group, 3 account name, 4
    ''' and 5 the date range, 6 the master1 column shown as the account name, 7 mobile column, 8 GST
    ''' nature value, 9 GST column, 10 narration rows, 11 cancelled vouchers, 12 vouchers pending
    ''' approval.
    ''' </summary>
    Public Sub loadDebitNoteReg(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        Dim Vchcode As Long, JVvalue As Double, SeriesCode As Long
        Dim FetchLedger As String, VchCodeTemp As Double, RowCount As Integer, RowCountBeforDateRange As Integer
        Dim Dbtype As String
        Dim CellValue() As String
        Dim rsTemp As ADODB.Recordset
        Dim VchCancelled As Boolean

        ' With Refresh checked, a second call after a load only sets the stop flags. The unchecked
        ' path sets ReportReload, so the next checked call takes this branch.
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ReportReload = True

            LableHading.Text = "Debit Note Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Footer totals are cleared before the per-row accumulation below adds into
            ' Throw_Total_Footer.
            Call Clear_Total_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            RowCountBeforDateRange = 0
            RowCount = 0


            MastList.Columns.Add("Date", 157, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 157, HorizontalAlignment.Center)

            ' The optional columns sit between Vch No and Account. All later cell indexes are
            ' computed from these same two flags, so this order and the row code must match.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("GST Nature", 100)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100)
            End If


            MastList.Columns.Add("Account", 297, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Amount", 157, HorizontalAlignment.Right)
            MastList.Columns.Add("Short Narration", 297)

            Call clsMaxWidth(MastList)

            Call CreateHeader("DebitNoteRegister", MastList)

            ' Seven slots cover the widest layout: Date, Vch No, GST Nature, Mobile No., Account,
            ' Total Amount and Short Narration. With fewer columns, the trailing slots stay empty.
            ReDim CellValue(6)
            MastList.BeginUpdate()

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' shornarr takes the left-trimmed t1 of the tran2 line with trantype 0 that matches
            ' the voucher, the date and the row's account v1. AccName reads the master1 column
            ' named by ReportFilters(6).
            FetchLedger = "  select seriescode,dated,vchcode,vchno,narration1,t1,Amount,Cancelled,v40 as vchaproval,ApprovalStatus as vchaproval1,(select ltrim(t1) from tran2 where trantype = 0 and vchcode = tran1.vchcode and dated = tran1.dated and mastercode1 = tran1.v1) as shornarr, "
            FetchLedger = FetchLedger & "  t1 as gstNature,(select " & ReportFilters(6) & " from master1 where code=tran1.v1) as AccName ,"
            FetchLedger = FetchLedger & "  (select t18 from master1 where code=tran1.v1) as mobileno"
            FetchLedger = FetchLedger & "  from tran1 where vchtype=" & VchType.DebitNote & " "

            FetchLedger = FetchLedger & "  and dated >= " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False)
            FetchLedger = FetchLedger & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(5)), 0, False) & ""

            ' Unless pending vouchers are requested, rows with a nonzero ApprovalStatus are kept
            ' only when v40 is nonzero. These are the same rows that are coloured maroon when
            ' filter 12 is "Y".
            If ReportFilters(12) <> "Y" Then
                FetchLedger = FetchLedger & " and (ApprovalStatus = 0 or v40 <> 0)"
            End If

            If ReportFilters(1) = "ALL" Then
                FetchLedger = FetchLedger & " "
            ElseIf ReportFilters(1) = "ONE" Then
                FetchLedger = FetchLedger & " and v1 = " &
                              MasterData.MasterName2Code(ReportFilters(3), 2, 0)
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The group filter keeps accounts whose parent group is in the list from
                ' GetGRPCodes, with -1 appended as its last item, limited to MasterType 2.
                FetchLedger = FetchLedger & " and v1 in ( select Code from master1 where parentgrp in  (" & GetGRPCodes(ReportFilters(2), False) & " -1 ) and MasterType = 2  ) "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' The SELECTED mode inserts ReportOptions.TempSelectedAccount into the IN list
                ' exactly as it is stored.
                FetchLedger = FetchLedger & " and v1 in ( " & ReportOptions.TempSelectedAccount & ") "
            Else
                FetchLedger = FetchLedger & " "
            End If

            If ReportFilters(0) = "--All Series--" Then
                FetchLedger = FetchLedger & ""
            Else
                FetchLedger = FetchLedger & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), VchType.DebitNote) & "  "
            End If

            ' Only "N" excludes cancelled vouchers. Any other value lets them through, and they
            ' are coloured chocolate below.
            If ReportFilters(11) = "N" Then
                FetchLedger = FetchLedger & " and Cancelled = 0 "
            End If

            If ReportFilters(8) = "All" Then
                FetchLedger = FetchLedger & "   "
            ElseIf ReportFilters(8) <> "All" Then
                ' Single quotes in the GST nature value are doubled before it is placed inside the
                ' SQL string literal.
                FetchLedger = FetchLedger & " and t1='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' "
            End If


            ' Ordering by dated, vchno and vchcode keeps all lines of one voucher next to each
            ' other. The change-of-voucher test in the loop depends on that.
            FetchLedger = FetchLedger & "   order by dated,vchno,vchcode "

            ' The sentinel is converted to Double and equals no real voucher code, so the first
            ' record always takes the new-voucher branch.
            VchCodeTemp = "99999999999.99"

            rsTemp = New ADODB.Recordset
            rsTemp = QueryExecutor.RunSqlQueryReturn(FetchLedger, 1)
            Dbtype = ""

            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

            ' Header dates follow the company date setting: the system format for DateTypes,
            ' otherwise the fixed dd-MM-yyyy pattern.
            If ReportOptions.Comp_CompanyDateType = DateTypes Then
                Lbl_Header5.Text = "From : " & GetSysFormatDate(ReportFilters(4)) & " To : " & GetSysFormatDate(ReportFilters(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            i = 1
            While Not rsTemp.EOF
                ' The loop stops as soon as ReportOptions.reportAbort is True, and rows added so
                ' far stay in the list.
                If ReportOptions.reportAbort Then Exit While
                ' The progress percentage is the 1-based position over RecordCount. For example,
                ' with 4 records the bar goes 25, 50, 75, 100.
                PrgressBar.Value = (i / rsTemp.RecordCount) * 100
                i = i + 1

                CellValue(0) = ""
                CellValue(1) = ""
                CellValue(2) = ""
                CellValue(3) = ""
                CellValue(4) = ""
                CellValue(5) = ""
                CellValue(6) = ""

                JVvalue = 0

                ' A new voucher code marks the start of a voucher. Before its own row is written,
                ' the narration rows of the previous voucher are emitted.
                If VchCodeTemp <> rsTemp.Fields("vchcode").Value Then

                    ' Vchcode still holds the previous row's voucher code at this point, and it is
                    ' 0 before the first row.
                    If ReportFilters(10) = "Y" And Vchcode >= 0 Then
                        FetchLedger = "select narration1,narration2 from tran1 "
                        FetchLedger = FetchLedger & " where  vchcode=" & Vchcode
                        Dim rsNarr As New ADODB.Recordset
                        Dim ShortNarrVchCode As Long = 0
                        rsNarr = QueryExecutor.RunSqlQueryReturn(FetchLedger, 1)

                        While Not rsNarr.EOF
                            CellValue(0) = ""
                            CellValue(1) = ""
                            CellValue(2) = ""
                            CellValue(3) = ""
                            CellValue(4) = ""
                            CellValue(5) = ""
                            CellValue(6) = ""
                            ' The narration goes in the Account column, whose index is 2 plus one
                            ' for each optional column shown. For example, with GST and Mobile
                            ' both shown it lands at index 4.
                            ShortNarrVchCode = 2
                            If ReportFilters(9) = "Y" Then
                                ShortNarrVchCode = ShortNarrVchCode + 1
                            End If
                            If ReportFilters(7) = "Y" Then
                                ShortNarrVchCode = ShortNarrVchCode + 1
                            End If
                            If Not IsDBNull(rsNarr.Fields("narration1").Value) AndAlso Len(Trim(rsNarr.Fields("narration1").Value)) > 0 Then
                                CellValue(ShortNarrVchCode) = rsNarr.Fields("narration1").Value
                                Call MastList_AddRows(MastList, CellValue, 0, 1, 1, 1, 0)
                                Dim lvsNarr As ListViewItem = New ListViewItem(CellValue)
                                ' VchCancelled and SeriesCode still describe the previous voucher
                                ' here, so its narration rows take that voucher's colour and tag.
                                If VchCancelled Then
                                    lvsNarr.ForeColor = Color.Chocolate
                                Else
                                    lvsNarr.ForeColor = Color.Blue
                                End If
                                lvsNarr.Tag = Vchcode & ";" & SeriesCode & ";"
                                MastList.Items.Add(lvsNarr)
                            End If
                            If Not IsDBNull(rsNarr.Fields("narration2").Value) AndAlso Len(Trim(rsNarr.Fields("narration2").Value)) > 0 Then
                                CellValue(ShortNarrVchCode) = rsNarr.Fields("narration2").Value
                                Call MastList_AddRows(MastList, CellValue, 0, 1, 1, 1, 0)
                                Dim lvsNarr As ListViewItem = New ListViewItem(CellValue)
                                If VchCancelled Then
                                    lvsNarr.ForeColor = Color.Chocolate
                                Else
                                    lvsNarr.ForeColor = Color.Blue
                                End If
                                lvsNarr.Tag = Vchcode & ";" & SeriesCode & ";"
                                MastList.Items.Add(lvsNarr)
                            End If

                            rsNarr.MoveNext()
                        End While

                    End If

                    ' Only the first line of a voucher shows the date, voucher number, GST nature
                    ' and mobile number. The continuation lines in the Else branch leave these
                    ' cells blank.
                    RowCount = 0
                    If ReportOptions.Comp_CompanyDateType = DateTypes Then
                        CellValue(0) = GetSysFormatDate(CDate(rsTemp.Fields("dated").Value))
                    Else
                        CellValue(0) = Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    CellValue(1) = Trim(rsTemp.Fields("vchno").Value) & ""
                    ' JVvalue is used as the running column index, starting after Date and Vch No
                    ' and advancing past each optional column.
                    JVvalue = 2
                    If ReportFilters(9) = "Y" Then
                        CellValue(JVvalue) = rsTemp.Fields("gstNature").Value & ""
                        JVvalue = JVvalue + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        CellValue(JVvalue) = rsTemp.Fields("mobileno").Value & ""
                        JVvalue = JVvalue + 1
                    End If
                Else
                    RowCount = 1
                    CellValue(0) = ""
                    CellValue(1) = ""
                    JVvalue = 2
                    If ReportFilters(9) = "Y" Then
                        CellValue(JVvalue) = ""
                        JVvalue = JVvalue + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        CellValue(JVvalue) = ""
                        JVvalue = JVvalue + 1
                    End If
                End If

                ' These assignments must come after the change test above. They make this row the
                ' previous voucher for the next iteration and for the narration block after the
                ' loop.
                SeriesCode = rsTemp.Fields("seriescode").Value
                Vchcode = rsTemp.Fields("vchcode").Value
                VchCodeTemp = rsTemp.Fields("vchcode").Value
                VchCancelled = rsTemp.Fields("Cancelled").Value <> 0

                CellValue(JVvalue) = rsTemp.Fields("AccName").Value & ""
                JVvalue = JVvalue + 1

                ' The cell uses the company currency decimal places, but the running total below
                ' is reformatted with 2 decimals on each addition.
                CellValue(JVvalue) = NumberToWords.FormatAmount(rsTemp.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                ' The footer array is indexed by the same column index as the Amount cell. For
                ' example, with neither optional column the total builds up in slot 3. An empty
                ' slot is first set to "0" so that CDbl succeeds.
                If Len(Trim(Throw_Total_Footer(JVvalue))) = 0 Then Throw_Total_Footer(JVvalue) = CStr(0)
                Throw_Total_Footer(JVvalue) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(JVvalue)) + CDbl(rsTemp.Fields("Amount").Value), 2)

                JVvalue = JVvalue + 1
                CellValue(JVvalue) = rsTemp.Fields("shornarr").Value & ""

                Call MastList_AddRows(MastList, CellValue, rsTemp.Fields("Vchcode").Value, 1, 1, 1, 0)
                Dim lvs As ListViewItem = New ListViewItem(CellValue)

                If rsTemp.Fields("Cancelled").Value <> 0 Then
                    lvs.ForeColor = Color.Chocolate
                End If


                ' The tag holds "vchcode;seriescode;" for the row's voucher, and the narration
                ' rows use the same format.
                lvs.Tag = rsTemp.Fields("Vchcode").Value & ";" & rsTemp.Fields("seriescode").Value & ";"

                ' This test runs after the cancelled check, so a pending-approval row shows maroon
                ' even when it is also cancelled.
                If ReportFilters(12) = "Y" And rsTemp.Fields("vchaproval").Value = 0 And rsTemp.Fields("vchaproval1").Value <> 0 Then
                    lvs.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(lvs)
                rsTemp.MoveNext()
            End While

            ' Narration rows are otherwise written only when the next voucher starts, so this
            ' block handles the last voucher once the loop ends.
            If ReportFilters(10) = "Y" And Vchcode >= 0 Then
                ' Here narration1 and narration2 come from separate queries. As a result, all
                ' narration1 rows for the voucher come before its narration2 rows.
                FetchLedger = "select narration1 from tran1 "
                FetchLedger = FetchLedger & " where  vchcode=" & Vchcode
                Dim rsNarr As New ADODB.Recordset
                Dim ShortNarrVchCode As Long = 0
                rsNarr = QueryExecutor.RunSqlQueryReturn(FetchLedger, 1)

                While Not rsNarr.EOF
                    CellValue(0) = ""
                    CellValue(1) = ""
                    CellValue(2) = ""
                    CellValue(3) = ""
                    CellValue(4) = ""
                    CellValue(5) = ""
                    CellValue(6) = ""
                    ShortNarrVchCode = 2
                    If ReportFilters(9) = "Y" Then
                        ShortNarrVchCode = ShortNarrVchCode + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ShortNarrVchCode = ShortNarrVchCode + 1
                    End If


                    If Not IsDBNull(rsNarr.Fields("narration1").Value) AndAlso Len(Trim(rsNarr.Fields("narration1").Value)) > 0 Then
                        CellValue(ShortNarrVchCode) = rsNarr.Fields("narration1").Value
                        Call MastList_AddRows(MastList, CellValue, 0, 1, 1, 1, 0)
                        Dim lvs As ListViewItem = New ListViewItem(CellValue)
                        ' Unlike the in-loop block, these trailing narration rows are always blue,
                        ' whatever the last voucher's cancelled state.
                        lvs.ForeColor = Color.Blue
                        lvs.Tag = Vchcode & ";" & SeriesCode & ";"
                        MastList.Items.Add(lvs)
                    End If
                    rsNarr.MoveNext()
                End While


                FetchLedger = "select narration2 from tran1 "
                FetchLedger = FetchLedger & " where  vchcode=" & Vchcode
                Dim rsTemp2 As New ADODB.Recordset
                Dim ShortNarrVchCode2 As Long = 0
                rsTemp2 = QueryExecutor.RunSqlQueryReturn(FetchLedger, 1)

                While Not rsTemp2.EOF
                    CellValue(0) = ""
                    CellValue(1) = ""
                    CellValue(2) = ""
                    CellValue(3) = ""
                    CellValue(4) = ""
                    CellValue(5) = ""
                    CellValue(6) = ""
                    ShortNarrVchCode2 = 2
                    If ReportFilters(9) = "Y" Then
                        ShortNarrVchCode2 = ShortNarrVchCode2 + 1
                    End If
                    If ReportFilters(7) = "Y" Then
                        ShortNarrVchCode2 = ShortNarrVchCode2 + 1
                    End If


                    If Not IsDBNull(rsTemp2.Fields("narration2").Value) AndAlso Len(Trim(rsTemp2.Fields("narration2").Value)) > 0 Then
                        CellValue(ShortNarrVchCode2) = rsTemp2.Fields("narration2").Value
                        Call MastList_AddRows(MastList, CellValue, 0, 1, 1, 1, 0)
                        Dim lvs As ListViewItem = New ListViewItem(CellValue)
                        lvs.ForeColor = Color.Blue
                        lvs.Tag = Vchcode & ";" & SeriesCode & ";"
                        MastList.Items.Add(lvs)
                    End If
                    rsTemp2.MoveNext()
                End While

            End If

            ' The array returned by UpdateTotaAtFooter replaces the caller's Throw_Total_Footer
            ' through the ByRef parameter.
            Throw_Total_Footer = UpdateTotaAtFooter(MastList, Throw_Total_Footer)

            MastList.EndUpdate()
            ' Both flags are set after a finished load, so the next check made while this load
            ' runs no longer applies to it.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub

End Class
