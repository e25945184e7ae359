' Fills a ListView with a gate pass in statement: inward gate pass lines (voucher type 28, method
' 1) dated within the chosen range, each paired through RefCode with any entry of another method
' that adjusts it. For each line it shows the issued, adjusted and pending quantity. The one
' method either only winds down a load already done or does a full rebuild: set the header labels,
' add columns, build and run one SQL query, then turn each row into a list item. ReportFilters is
' read by position, and the AppGlobals reportAbort and tmpentercnt flags are shared with the rest
' of the report code.
Imports System.Data.SQLite
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Collections
Partial Public Class AdvInvRepModule

    ''' <summary>
    ''' ReportFilters positions used: 0 party mode (ALL, GROUP, ONE, SELECTED), 1 group list, 2
    ''' party name or alias, 3 series name, 4 and 5 from and to dates, 6 and 11 party and item
    ''' display mode, 7 location flag, 8 amount flag, 9 pending filter, 10 adjustment columns flag.
    ''' ReportReload is ByRef, so the caller's flag stays True after the first full load.
    ''' </summary>
    Public Sub loadPendingGatePassInlist(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Long

        ' With refresh ticked and a load already done, no query runs and the list is left as it
        ' is; the closing steps below still recompute the footer totals from the rows already
        ' shown.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            Dim qstr As String = ""
            Dim UpperIndex As Double = 0
            Dim lstitem As ListViewItem

            LableHading.Text = "Gate Pass In Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ''''Header
            clearExtra_Header_Footer_lbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Lbl_Header4.Text = "Series Name : " & ReportFilters(3) ' Series Name
            ' The header date range follows the company date setting; otherwise it is forced to
            ' day-month-year.
            If AppGlobals.Comp_CompanyDateType = StandardDateType Then
                Lbl_Header5.Text = "From : " & ConvertFromMySqlDate(CDate(ReportFilters(4))) & " To : " & ConvertFromMySqlDate(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            ' Column order here must match the order cells are written into MastStr in the loop:
            ' six fixed columns, then Amount, Location and the four adjustment columns when their
            ' flags are "Y", then Pending Qty. and Bill Amount last.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Gate Pass No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Description", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)

            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If

            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Location", 120, HorizontalAlignment.Left)
            End If

            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Adj. Date", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. Vchno.", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. Vchtype", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. Qty.", 120, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Pending Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Bill Amount", 120, HorizontalAlignment.Right)
            ChangeColumnName(MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' MastStr has 51 slots, but a row fills at most indices 0 to 13 when every optional
            ' column is on; the rest stay unset.
            Dim MastStr(50) As String
            CheckAccountsListUserAccessRight("PendingGatePassInlist", MastList)
            Dim rs1 As New ADODB.Recordset, qt1 As String = ""
            ' The left self join gives unadjusted lines null vch2 columns, and grouping by the
            ' vch2 date, number and type yields one row per distinct adjusting voucher, so a line
            ' adjusted by two vouchers appears twice. Series and unit come from Top 1 subqueries.
            qstr = "  select *  from ( select vch1.dated, vch1.RefCode ,vch1.vchtype ,vch1.vchcode,vch1.VchNo,vch1.ItemCode,vch1.PartyCode,vch1.MCCode,sum(vch1.MainQty) as qty ,sum(vch1.Amount) as amt "
            qstr = qstr & " ,vch2.Dated as adjdate,vch2.VchNo as adjvchno, vch2.VchType as adjvchtype,sum(vch2.MainQty) as adjqty,sum(vch2.Amount) as adjamt, "
            qstr = qstr & " (select Top 1 seriescode from tran1 where vchcode = vch1.vchcode) as seri,"
            qstr = qstr & "  (select Top 1 V1 from master1 as M2 where M2.Code = vch1.Itemcode) as unit "
            qstr = qstr & "  from (VchItemRef_GatePass as vch1 left join  VchItemRef_GatePass as vch2 on vch2.RefCode = vch1.RefCode  AND  vch1.Method<>vch2.Method)"
            qstr = qstr & "  where vch1.Method = 1 and vch1.VchType = " & 28
            ' Both date bounds are inclusive.
            qstr = qstr & " and vch1.dated >= " & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            qstr = qstr & "  and vch1.dated <= " & FormatDateTime(CDate(ReportFilters(5)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & "  "
            If ReportFilters(0) = "ALL" Then
                qstr = qstr & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The trailing -1 follows whatever FilterLormeren returns, so the IN list still
                ' has one value even when that list is empty.
                qstr = qstr & "  and vch1.PartyCode in (select code from master1 where mastertype=2  and parentgrp in (" & FilterLormeren(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' Single quotes are doubled to keep the SQL literal intact; a party matches on
                ' either name or alias.
                qstr = qstr & "  and vch1.PartyCode  in (select code from master1 where  mastertype=2   and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedAccount is placed into the IN clause as it stands, so it
                ' must already be a code list valid in SQL.
                qstr = qstr + "  and vch1.PartyCode  in (" + AppGlobals.TempSelectedAccount + ")"
            End If
            qstr = qstr & "  GROUP BY vch1.Dated, vch1.VchNo, vch1.vchcode, vch1.ItemCode, vch1.PartyCode, vch1.VchType,vch1.RefCode,vch1.MCCode, "
            qstr = qstr & " vch2.Dated, vch2.VchNo, vch2.vchtype) as v"
            ' The series test sits on the outer query because seri is a computed column of the
            ' inner one.
            If ReportFilters(3) = "--All Series--" Then
                qstr = qstr & ""
            Else
                qstr = qstr & " where  seri = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 28) & "  "
            End If
            qstr = qstr & "  order by dated,VchNo,VchCode,vchtype "
            Dim rsBill As New ADODB.Recordset
            rsBill = QueryExecutor.RunSqlQueryReturn(qstr, 1)
            ReportRowCounter = 1
            Do While Not rsBill.EOF
                ' Any True value ends the loop before the row is read, so the flag must be False
                ' on entry for rows to load.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Progress is the share of rows read so far; for example, row 25 of 50 gives 50.
                PrgressBar.Value = (ReportRowCounter / rsBill.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                ' Clearing 0 to 13 covers the widest possible row; a new column needs this reset
                ' extended, or values from the previous row would leak into blank cells.
                MastStr(0) = ""
                MastStr(1) = ""
                MastStr(2) = ""
                MastStr(3) = ""
                MastStr(4) = ""
                MastStr(5) = ""
                MastStr(6) = ""
                MastStr(7) = ""
                MastStr(8) = ""
                MastStr(9) = ""
                MastStr(10) = ""
                MastStr(11) = ""
                MastStr(12) = ""
                MastStr(13) = ""

                Dim qty As Double = 0
                Dim amt As Double = 0

                UpperIndex = 0

                ' Pending quantity and amount are the line's own sums plus the adjusting sums;
                ' because adjustment quantities are shown negated below, a stored adjqty of -4
                ' against qty 10 shows Adj. Qty. 4 and Pending Qty. 6.
                If Not IsDBNull(rsBill.Fields("qty").Value) Then
                    qty = rsBill.Fields("qty").Value
                End If
                If Not IsDBNull(rsBill.Fields("amt").Value) Then
                    amt = rsBill.Fields("amt").Value
                End If

                If Not IsDBNull(rsBill.Fields("adjqty").Value) Then
                    qty = qty + rsBill.Fields("adjqty").Value
                End If
                If Not IsDBNull(rsBill.Fields("adjamt").Value) Then
                    amt = amt + rsBill.Fields("adjamt").Value
                End If

                Dim EntryPermission As Boolean
                ' "Pending Only" keeps only rows with no adjusting voucher; any other value keeps
                ' every row.
                If ReportFilters(9) = "Pending Only" Then
                    If IsDBNull(rsBill.Fields("adjdate").Value) And IsDBNull(rsBill.Fields("adjvchno").Value) And IsDBNull(rsBill.Fields("adjvchtype").Value) Then
                        EntryPermission = True
                    Else
                        EntryPermission = False
                    End If
                Else
                    EntryPermission = True
                End If
                If EntryPermission = True Then
                    MastStr(UpperIndex) = ConvertFromMySqlDate(rsBill.Fields("dated").Value)
                    UpperIndex = UpperIndex + 1
                    MastStr(UpperIndex) = Trim(rsBill.Fields("vchno").Value)
                    UpperIndex = UpperIndex + 1
                    ' A display mode other than the three handled leaves the party cell blank, and
                    ' UpperIndex still advances so later cells stay aligned.
                    If ReportFilters(6) = "Name" Then
                        MastStr(UpperIndex) = MasterData.MasterCode2Name(rsBill.Fields("partycode").Value)
                    ElseIf ReportFilters(6) = "Alias" Then
                        MastStr(UpperIndex) = MasterData.MasterCode2Alias(rsBill.Fields("partycode").Value)
                    ElseIf ReportFilters(6) = "PrintName" Then
                        MastStr(UpperIndex) = GetMasterPrintName(rsBill.Fields("partycode").Value)
                    End If
                    UpperIndex = UpperIndex + 1
                    If ReportFilters(11) = "Name" Then
                        MastStr(UpperIndex) = MasterData.MasterCode2Name(rsBill.Fields("ItemCode").Value)
                    ElseIf ReportFilters(11) = "Alias" Then
                        MastStr(UpperIndex) = MasterData.MasterCode2Alias(rsBill.Fields("ItemCode").Value)
                    ElseIf ReportFilters(11) = "PrintName" Then
                        MastStr(UpperIndex) = GetMasterPrintName(rsBill.Fields("ItemCode").Value)
                    End If
                    UpperIndex = UpperIndex + 1

                    ' The Qty. cell and its footer total use the line's own quantity, not the
                    ' pending quantity; the footer slot starts at 0 when empty and is rounded to 2
                    ' places after each addition.
                    MastStr(UpperIndex) = ConvertFromMySqlNumeric(rsBill.Fields("qty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(UpperIndex))) = 0 Then Throw_Total_Footer(UpperIndex) = CStr(0)
                    Throw_Total_Footer(UpperIndex) = RoundDouble((CDbl(Throw_Total_Footer(UpperIndex)) + CDbl(rsBill.Fields("qty").Value)), 2)

                    UpperIndex = UpperIndex + 1
                    MastStr(UpperIndex) = MasterData.MasterCode2Name(rsBill.Fields("unit").Value)

                    UpperIndex = UpperIndex + 1
                    ' Amount is written only when its column exists, so UpperIndex advances only
                    ' then, keeping the cells in step with the columns.
                    If ReportFilters(8) = "Y" Then
                        MastStr(UpperIndex) = RoundDouble(rsBill.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(UpperIndex))) = 0 Then Throw_Total_Footer(UpperIndex) = CStr(0)
                        Throw_Total_Footer(UpperIndex) = RoundDouble((CDbl(Throw_Total_Footer(UpperIndex)) + CDbl(rsBill.Fields("amt").Value)), 2)
                        UpperIndex = UpperIndex + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        MastStr(UpperIndex) = MasterData.MasterCode2Name(rsBill.Fields("MCCode").Value)
                        UpperIndex = UpperIndex + 1
                    End If

                    ' Each adjustment slot advances even when its value is null, so an unadjusted
                    ' row leaves four blank cells and Pending Qty. stays under its column.
                    If ReportFilters(10) = "Y" Then
                        If Not IsDBNull(rsBill.Fields("adjdate").Value) Then
                            MastStr(UpperIndex) = Format(rsBill.Fields("adjdate").Value, "dd-MM-yyyy")
                        End If
                        UpperIndex = UpperIndex + 1
                        If Not IsDBNull(rsBill.Fields("adjvchno").Value) Then
                            MastStr(UpperIndex) = Trim(rsBill.Fields("adjvchno").Value)
                        End If
                        UpperIndex = UpperIndex + 1
                        If Not IsDBNull(rsBill.Fields("adjvchtype").Value) Then
                            MastStr(UpperIndex) = MasterData.Vchtype2ShortName(rsBill.Fields("adjvchtype").Value)
                        End If
                        UpperIndex = UpperIndex + 1
                        If Not IsDBNull(rsBill.Fields("adjqty").Value) Then
                            ' The stored adjustment quantity is shown with its sign reversed.
                            MastStr(UpperIndex) = ConvertFromMySqlNumeric(CStr(rsBill.Fields("adjqty").Value * -1), InventorySettings.QtyDecimal)
                        End If
                        UpperIndex = UpperIndex + 1
                    End If

                    MastStr(UpperIndex) = ConvertFromMySqlNumeric(CStr(qty), InventorySettings.QtyDecimal)

                    UpperIndex = UpperIndex + 1
                    ' Bill Amount is the Amount of the first tran1 row for this voucher; it is
                    ' formatted with the quantity decimal setting, and with no tran1 row the last
                    ' cell stays blank.
                    qt1 = "select * from tran1 where Vchcode = " & rsBill.Fields("Vchcode").Value & " "
                    rs1 = QueryExecutor.RunSqlQueryReturn(qt1, 1)
                    If rs1.RecordCount > 0 Then
                        MastStr(UpperIndex) = ConvertFromMySqlNumeric(rs1.Fields("Amount").Value, InventorySettings.QtyDecimal)
                        UpperIndex = UpperIndex + 1
                    End If
                    rs1.Close()
                    UpdateLastRowIndex(MastList, MastStr, rsBill.Fields("Vchcode").Value, 1, 1, 1, 0)
                    lstitem = New ListViewItem(MastStr)
                    ' Adjusted rows get a tag of the from date, to date, amount flag, party code
                    ' and RefCode under the PendingGatePassInlist_OnEnter marker; unadjusted rows
                    ' get voucher code, type and series, each field ending with a semicolon.
                    If Not IsDBNull(rsBill.Fields("adjdate").Value) And Not IsDBNull(rsBill.Fields("adjvchno").Value) And Not IsDBNull(rsBill.Fields("adjvchtype").Value) Then
                        lstitem.Tag = "PendingGatePassInlist_OnEnter" & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(8) & ";" & rsBill.Fields("partycode").Value & ";" & rsBill.Fields("refcode").Value & ";"
                    Else
                        lstitem.Tag = rsBill.Fields("Vchcode").Value & ";" & rsBill.Fields("vchtype").Value & ";" & rsBill.Fields("seri").Value & ";"

                    End If
                    MastList.Items.Add(lstitem)
                End If
                rsBill.MoveNext()

            Loop
            rsBill.Close()
        End If
        ' Runs in both branches, so the footer totals built in the loop are replaced by the totals
        ' of the columns as they now stand in the list.
        Throw_Total_Footer = GetColumnTotal(MastList, Throw_Total_Footer)

        ' Leaving reportAbort True here means the next full load's loop stops at once unless
        ' something clears it first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
