' Builds a purchase report grouped by account group in a ListView. It first lays out columns
' chosen by the report filters, then reads each account group from master1. For each group it
' totals quantity, amount and voucher counts for the date range from tran2 and tran1, and adds one
' row. Column headers and row cells come from the same branches over filters 5, 7 and 8, so each
' filled cell lands under its own header. Running column totals build up in Throw_Total_Footer as
' strings, indexed by the same column number. Calling it again while the refresh box is ticked and
' ReportReload is already True skips the rebuild and only raises the shared abort flag.
Imports System.Data.OleDb
Imports System.Data.DataTable
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by index: 2 and 3 are the start and end dates, 5, 6 and 8 are "Y"
    ''' switches, and 7 is the mode string. Indexes 0, 1, 4 and 9 are only copied into each row's
    ''' Tag. ReportReload and Throw_Total_Footer are changed for the caller.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardDateRange22(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpentercnt As Long
        ' The company's date type is compared with this constant to choose between DateToStr and a
        ' fixed dd-MM-yyyy format for the header.
        Const Gregorian As String = CompanyDateTypeAD

        ' This second-call path sets AppGlobals.reportAbort, which the record loop checks before
        ' each group, and then goes straight to the shared tail without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded makes the next call with the refresh box ticked take
            ' the abort branch above.
            ReportReload = True


            LableHading.Text = "Purchase Party Group Wise Standard Date Range"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            SetTotalArrayNull(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Name and Units always occupy columns 0 and 1; the mode-dependent columns that follow
            ' start at index 2.
            MastList.Columns.Add("Account Group Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)

            ' When filter 5 is "Y", each quantity column gets an amount column beside it;
            ' otherwise only quantities appear. A mode string matching none of the four cases adds
            ' no columns here.
            If ReportFilters.Item(5) = "Y" Then
                If ReportFilters.Item(7) = "Nett Purchase" Then
                    MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Nett Purc. Amt", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Purc. Amt", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Purc. Amt", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Left)

                End If

            Else
                If ReportFilters.Item(7) = "Nett Purchase" Then
                    MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters.Item(7) = "Purchase Only" Then

                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then

                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)

                End If

            End If

            ' Voucher-count columns come after all quantity and amount columns; the row-filling
            ' code later in the method uses the same order.
            If ReportFilters.Item(8) = "Y" Then
                If ReportFilters.Item(7) = "Nett Purchase" Then
                    MastList.Columns.Add("No. of Vch.(Purc.)", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("No. of Vch.(Purc.)", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("No. of Vch.(Return)", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                    MastList.Columns.Add("No. of Vch.(Purc.)", 100, HorizontalAlignment.Left)
                ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                    MastList.Columns.Add("No. of Vch.(Return)", 100, HorizontalAlignment.Left)

                End If

            End If


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call SetMastListProperty("PurchasePartyGroupWiseStandardDateRange", MastList)


            ' ReportRow has 41 slots, but the widest layout uses 8. For example, filter 5 "Y",
            ' mode "Purchase And Purchase Return" and filter 8 "Y" give Name, Units, four qty/amt
            ' columns and two voucher counts, at indexes 0 to 7.
            Dim ReportRow(40) As String
            SetTotalArrayNull(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Both branches show filters 2 and 3 as the range, the same values used as the SQL
            ' date bounds below.
            If AppGlobals.Comp_CompanyDateType = Gregorian Then

                Lbl_Header2.Text = "Date From : " & DateToStr(ReportFilters.Item(2)) & " To : " & DateToStr(ReportFilters.Item(3))
            Else

                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")

            End If

            Dim lvitem As ListViewItem

            Dim SelectedMasterList As String = ""

            ' The string is built from character codes. When filter 6 is "Y" it is spliced into
            ' the code IN list directly ahead of the literal 1.
            SelectedMasterList = SelectedMasterList & chr(117)
            SelectedMasterList = SelectedMasterList & chr(116)
            SelectedMasterList = SelectedMasterList & chr(111)
            SelectedMasterList = SelectedMasterList & chr(112)
            SelectedMasterList = SelectedMasterList & chr(128)

            Dim sSql As String

            ' Each row this query returns (code and name) becomes exactly one report row; filter 6
            ' only chooses between the built list with mastertype 1 and a fixed list of five codes
            ' with mastertype 1 or 2.
            If ReportFilters.Item(6) = "Y" Then

                sSql = "select code,name from master1 where mastertype in (1) and code in(" & SelectedMasterList & "1) "
            Else

                sSql = "select code,name from master1 where mastertype in (1,2) and code in(116,117,111,112,128)   "

            End If


            Dim rsSale As New ADODB.Recordset
            ' These accumulators are zeroed at the top of every group, so nothing carries over
            ' from the previous group.
            Dim purcvch, srtnvch, purcqty, srtnqty, nettpurchaseqty, purcamount, srtnamount, nettpurchaseamount, tmpqty, tmpamount As Double
            Dim colCnt As Integer
            ' rsSale.RecordCount is the denominator for the progress bar inside the loop.
            rsSale = QueryExecutor.RunSqlQueryReturn(sSql, 1)

            tmpentercnt = 1

            ' The abort flag is checked before any work on a group, so an abort leaves the groups
            ' already added in the list.
            While Not rsSale.EOF
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' The counter starts at 1 and is read before it is incremented. With 12 groups,
                ' the first shows 1/12*100, which is 8.33 and stored as 8, and the last shows 100.
                PrgressBar.Value = (tmpentercnt / rsSale.RecordCount) * 100
                tmpentercnt = tmpentercnt + 1


                purcvch = 0
                srtnvch = 0
                purcqty = 0
                srtnqty = 0
                nettpurchaseqty = 0
                purcamount = 0
                srtnamount = 0
                nettpurchaseamount = 0
                tmpqty = 0
                tmpamount = 0
                colCnt = 0


                ' gotrecord chooses between a full row with totals and a row holding only the
                ' group name.
                Dim gotrecord As Boolean = False
                'Group Total For Sale Party Group
                Dim sSql3 As String

                ' The outer query has no GROUP BY, so it returns one aggregate row. COUNT ignores
                ' NULLs, so salevch counts only vouchers for which svchcode was found, and srtnvch
                ' likewise.
                sSql3 = " Select count(svchcode) as salevch,count(srvcchode) as srtnvch, " & " sum(saleqty1) as saleqty,"
                sSql3 = sSql3 & " sum(srtnqty1) as srtnqty, sum(nettsaleqty1) as nettsaleqty, sum(saleamt1) as saleamt, sum(srtnamt1) as srtnamt, sum(nettsaleamt1) as nettsaleamt from("

                ' DISTINCT on vchcode and vchtype lists a voucher once even when several of its
                ' tran2 lines match the group. Without it, that voucher's sums and count would be
                ' added once per matching line.
                sSql3 = sSql3 & "  select DISTINCT vchcode,vchtype,"

                ' These lookups are non-NULL only when tran1 holds the voucher with vchtype 2 or
                ' 10 respectively; that is what the two COUNTs above count.
                sSql3 = sSql3 & " (select top 1 vchcode FROM tran1  WHERE vchtype=2  and vchcode = t.vchcode) as svchcode,"

                sSql3 = sSql3 & " (select top 1 vchcode FROM tran1  WHERE vchtype=10 and vchcode = t.vchcode) as srvcchode,"

                ' Quantities come from v145 and amounts from v3, summed over trantype 1 lines.
                ' Each correlated sum is keyed on vchcode and vchtype only, not on the party, so
                ' it covers every trantype 1 line of that voucher.
                sSql3 = sSql3 & " (select sum(v145) FROM tran2  WHERE trantype=1 and vchtype=2  and vchcode = t.vchcode) as saleqty1,"
                sSql3 = sSql3 & " (select sum(v145) FROM tran2  WHERE trantype=1 and vchtype=10 and vchcode = t.vchcode) as srtnqty1,"
                ' The nett columns add lines of both vchtype 2 and 10 in a single SUM, rather than
                ' combining the separate purchase and return sums.
                sSql3 = sSql3 & " (select sum(v145) FROM tran2  WHERE trantype=1 and vchtype in (2,10) and vchcode = t.vchcode) as nettsaleqty1,"

                sSql3 = sSql3 & " (select sum(v3) FROM tran2  WHERE trantype=1 and vchtype=2  and vchcode = t.vchcode) as saleamt1,"
                sSql3 = sSql3 & " (select sum(v3) FROM tran2  WHERE trantype=1 and vchtype=10  and vchcode = t.vchcode) as srtnamt1,"
                sSql3 = sSql3 & " (select sum(v3) FROM tran2  WHERE trantype=1 and vchtype in (2,10) and vchcode = t.vchcode) as nettsaleamt1 "

                ' Lines are tied to the current group through v150, which must be a master1 code
                ' of mastertype 2 whose ParentGrp is this group's code. The code is concatenated
                ' straight into the SQL.
                sSql3 = sSql3 & " FROM tran2 as t  WHERE t.v150 in (select code from master1 where mastertype=2 and  ParentGrp in (" & rsSale.Fields("code").Value & "))"

                sSql3 = sSql3 & " and t.trantype=1 and t.vchtype in (2,10) "
                ' Both date bounds are inclusive and come from the same filters shown in the
                ' header, formatted by SetSQLDateFormatReport.
                sSql3 = sSql3 & " and t.dated >= " & SetSQLDateFormatReport(ReportFilters.Item(2), 0, False) & "  and t.dated <= " & SetSQLDateFormatReport(ReportFilters.Item(3), 0, False) & ""
                sSql3 = sSql3 & " ) as v"

                Dim rsreport2 As New ADODB.Recordset
                rsreport2 = QueryExecutor.RunSqlQueryReturn(sSql3, 1)

                ' Because the aggregate yields a single row, this loop normally runs once; the +=
                ' form would still total correctly if more rows came back.
                If rsreport2.RecordCount > 0 Then   'If Data Belongs to this a/c group
                    gotrecord = True

                    While Not rsreport2.EOF

                        ' With no matching vouchers, the COUNTs give 0 but every SUM gives NULL.
                        ' These guards leave the totals at 0 in that case, instead of adding
                        ' DBNull.
                        If Not (IsDBNull(rsreport2.Fields("salevch").Value)) Then
                            purcvch = purcvch + rsreport2.Fields("salevch").Value
                        End If

                        If Not (IsDBNull(rsreport2.Fields("srtnvch").Value)) Then
                            srtnvch = srtnvch + rsreport2.Fields("srtnvch").Value
                        End If


                        If Not (IsDBNull(rsreport2.Fields("saleqty").Value)) Then
                            purcqty = purcqty + rsreport2.Fields("saleqty").Value
                        End If

                        If Not (IsDBNull(rsreport2.Fields("srtnqty").Value)) Then
                            srtnqty = srtnqty + rsreport2.Fields("srtnqty").Value
                        End If

                        If Not (IsDBNull(rsreport2.Fields("nettsaleqty").Value)) Then
                            nettpurchaseqty = nettpurchaseqty + rsreport2.Fields("nettsaleqty").Value
                        End If

                        If Not (IsDBNull(rsreport2.Fields("saleamt").Value)) Then
                            purcamount = purcamount + rsreport2.Fields("saleamt").Value
                        End If

                        If Not (IsDBNull(rsreport2.Fields("srtnamt").Value)) Then
                            srtnamount = srtnamount + rsreport2.Fields("srtnamt").Value
                        End If

                        If Not (IsDBNull(rsreport2.Fields("nettsaleamt").Value)) Then
                            nettpurchaseamount = nettpurchaseamount + rsreport2.Fields("nettsaleamt").Value
                        End If

                        rsreport2.MoveNext()
                    End While
                Else
                    ' These zeros repeat the per-group reset above; the only effect of this branch
                    ' is gotrecord = False.
                    gotrecord = False
                    purcvch = 0
                    srtnvch = 0
                    purcqty = 0
                    srtnqty = 0
                    nettpurchaseqty = 0
                    purcamount = 0
                    srtnamount = 0
                    nettpurchaseamount = 0
                End If


                If gotrecord = True Then
                    ' The array is reused for every group, so slots 0 to 20 are cleared to stop
                    ' the previous group's values showing in a shorter row. That covers all 8
                    ' slots any layout can fill.
                    ReportRow(0) = ""
                    ReportRow(1) = ""
                    ReportRow(2) = ""
                    ReportRow(3) = ""
                    ReportRow(4) = ""
                    ReportRow(5) = ""
                    ReportRow(6) = ""
                    ReportRow(7) = ""
                    ReportRow(8) = ""
                    ReportRow(9) = ""
                    ReportRow(10) = ""
                    ReportRow(11) = ""
                    ReportRow(12) = ""
                    ReportRow(13) = ""
                    ReportRow(14) = ""
                    ReportRow(15) = ""
                    ReportRow(16) = ""
                    ReportRow(17) = ""
                    ReportRow(18) = ""
                    ReportRow(19) = ""
                    ReportRow(20) = ""

                    colCnt = 0


                    ' Column 0 holds the group name and column 1 the fixed text "Unit". colCnt
                    ' then points at the first value column, index 2.
                    ReportRow(colCnt) = rsSale.Fields("name").Value
                    colCnt = colCnt + 1

                    ReportRow(colCnt) = "Unit"
                    colCnt = colCnt + 1


                    ' These branches must stay identical in order and width to the header
                    ' branches; adding a column in one place without the other shifts every later
                    ' cell and footer total.
                    If ReportFilters.Item(5) = "Y" Then
                        If ReportFilters.Item(7) = "Nett Purchase" Then
                            ReportRow(colCnt) = GetDecimal(nettpurchaseqty, 2)
                            ' A blank footer slot is set to 0 first, because CDbl on an empty
                            ' string throws. For example, "" becomes 0, then 0 + 12.5 is stored
                            ' through GetDecimal; the next group's 7.25 is added to that stored
                            ' value.
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            ' Footer totals are stored under the same index as the row cell, so
                            ' each total sits under its column.
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + nettpurchaseqty, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(nettpurchaseamount, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + nettpurchaseamount, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then


                            ReportRow(colCnt) = GetDecimal(purcqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcqty, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(purcamount, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcamount, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnqty, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(srtnamount, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnamount, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase Only" Then
                            ReportRow(colCnt) = GetDecimal(purcqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcqty, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(purcamount, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcamount, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then
                            ReportRow(colCnt) = GetDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnqty, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(srtnamount, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnamount, 2)
                            colCnt = colCnt + 1

                        End If
                    Else

                        ' Without the amount switch, each mode fills only its quantity columns,
                        ' matching the headers added when filter 5 is not "Y".
                        If ReportFilters.Item(7) = "Nett Purchase" Then
                            ReportRow(colCnt) = GetDecimal(nettpurchaseqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + nettpurchaseqty, 2)
                            colCnt = colCnt + 1


                        ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then

                            ReportRow(colCnt) = GetDecimal(purcqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcqty, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnqty, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase Only" Then

                            ReportRow(colCnt) = GetDecimal(purcqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcqty, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then

                            ReportRow(colCnt) = GetDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnqty, 2)
                            colCnt = colCnt + 1

                        End If

                    End If

                    ' Voucher counts are whole numbers but go through GetDecimal with 2 places,
                    ' the same as the other values, and are added into the footer the same way.
                    If ReportFilters.Item(8) = "Y" Then
                        If ReportFilters.Item(7) = "Nett Purchase" Then
                            ReportRow(colCnt) = GetDecimal(purcvch, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcvch, 2)
                            colCnt = colCnt + 1


                        ElseIf ReportFilters.Item(7) = "Purchase And Purchase Return" Then
                            ReportRow(colCnt) = GetDecimal(purcvch, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcvch, 2)
                            colCnt = colCnt + 1

                            ReportRow(colCnt) = GetDecimal(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnvch, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase Only" Then

                            ReportRow(colCnt) = GetDecimal(purcvch, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + purcvch, 2)
                            colCnt = colCnt + 1

                        ElseIf ReportFilters.Item(7) = "Purchase Return Only" Then

                            ReportRow(colCnt) = GetDecimal(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                            Throw_Total_Footer(colCnt) = GetDecimal(CDbl(Throw_Total_Footer(colCnt)) + srtnvch, 2)
                            colCnt = colCnt + 1

                        End If

                    End If

                    ' The item takes all 41 strings. Details view shows only as many subitems as
                    ' there are columns, so the trailing blanks stay hidden.
                    lvitem = New ListViewItem(ReportRow)
                    ' The Tag joins with semicolons the report key, filters 0 through 9 and the
                    ' group name, 12 fields in all, and ends with a semicolon.
                    lvitem.Tag = "PurchasePartyGroupWiseStandardDateRange2;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & rsSale.Fields("name").Value & ";"
                    MastList.Items.Add(lvitem)

                ElseIf gotrecord = False Then

                    ReportRow(0) = ""
                    ReportRow(1) = ""
                    ReportRow(2) = ""
                    ReportRow(3) = ""
                    ReportRow(4) = ""
                    ReportRow(5) = ""
                    ReportRow(6) = ""
                    ReportRow(7) = ""
                    ReportRow(8) = ""
                    ReportRow(9) = ""
                    ReportRow(10) = ""
                    ReportRow(11) = ""
                    ReportRow(12) = ""
                    ReportRow(13) = ""
                    ReportRow(14) = ""
                    ReportRow(15) = ""
                    ReportRow(16) = ""
                    ReportRow(17) = ""
                    ReportRow(18) = ""
                    ReportRow(19) = ""
                    ReportRow(20) = ""

                    ' A group with no data gets its name only. Units and all value cells stay
                    ' blank, and the footer totals are not touched.
                    colCnt = 0

                    ReportRow(colCnt) = rsSale.Fields("name").Value
                    colCnt = colCnt + 1

                    ' This row carries the same Tag layout as a row with data, so rows look alike
                    ' to anything reading the Tag.
                    lvitem = New ListViewItem(ReportRow)
                    lvitem.Tag = "PurchasePartyGroupWiseStandardDateRange2;" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & rsSale.Fields("name").Value & ";"
                    MastList.Items.Add(lvitem)

                End If


                ' The next group is fetched only after its row is added; an abort exits at the top
                ' of the loop before any row is built.
                rsSale.MoveNext()
            End While
        End If

        ' This tail runs after a normal build, an abort partway through, and the second-call
        ' branch. It sets the qualified global, not the local Long counter, hides the progress bar
        ' and lets pending window messages run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
