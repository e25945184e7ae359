' Fills a ListView with one row for each account in the chosen group. Each row holds quantity,
' amount and voucher-count totals for a date range. A first query lists the accounts. A second
' query, run once per account, returns all of that account's totals in a single row. ReportFilters
' decides which columns exist, and the value-filling code walks the same branches in the same
' order, so cell indices and column indices stay in step. Throw_Total_Footer collects the running
' column totals. ReportReload, AppGlobals.reportAbort and the RefreshReport checkbox together let
' a second call stop a load that is still running.
Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters positions read here: 0 is "Y"/"N" for the party filter, 1 is the party names,
    ''' 2 and 3 are the start and end dates, 5 = "Y" adds amount columns, 7 is the mode string, 8 =
    ''' "Y" adds voucher-count columns, and 10 is the group name. Throw_Total_Footer is indexed by
    ''' column position, so slot i holds the total for column i.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardDateRange2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comp_CompanyDateType is compared with this value to choose between ConvertDate and a
        ' plain dd-MM-yyyy format for the date header.
        Const CompanyTypeAccounting As String = CompanyDateTypeAD
        ' One-based row counter that drives the progress bar.
        Dim LoopCount As Long

        ' With the box checked and a load already flagged, this call stops the load instead of
        ' starting one. Setting reportAbort makes the account loop exit at its next check. The
        ' method ends through the same shared exit code either way.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint and handle pending input before control returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Flags a load as running, so the next checked call takes the stop branch above.
            ReportReload = True

            LableHading.Text = "Purchase Party Group Wise Standard Date Range"
            ' Both items and columns are cleared because the column set depends on the filters and
            ' can differ between runs.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ClearFooterColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column order is: name, Units, quantity columns for the mode, amount columns if
            ' ReportFilters(5) is "Y", then voucher-count columns if ReportFilters(8) is "Y". The
            ' row-filling code later depends on exactly this order.
            MastList.Columns.Add("Account Group Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)
            ' ReportFilters(7) must match one of these four strings exactly. Any other value adds
            ' no quantity columns here, and the row code then fills no quantity cells either.
            If ReportFilters(7) = "Nett Purchase" Then

                MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)

            ElseIf ReportFilters(7) = "Purchase And Purchase Return" Then

                MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)

            ElseIf ReportFilters(7) = "Purchase Only" Then

                MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)

            ElseIf ReportFilters(7) = "Purchase Return Only" Then

                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)

            End If
            ' These columns reuse the quantity headings, but the cells filled under them hold the
            ' v3 amount sums.
            If ReportFilters(5) = "Y" Then
                If ReportFilters(7) = "Nett Purchase" Then

                    MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters(7) = "Purchase And Purchase Return" Then

                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Nett Purc. Qty", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters(7) = "Purchase Only" Then

                    MastList.Columns.Add("Purc. Qty", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters(7) = "Purchase Return Only" Then

                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)

                End If
            End If
            ' The two modes that cover both voucher types get separate purchase and return count
            ' columns. The single-type modes get one count column.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(7) = "Nett Purchase" Or ReportFilters(7) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("No. of Vch.(Purc.)", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("No. of Vch.(Return)", 100, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("No. of Vch.", 100, HorizontalAlignment.Left)
                End If


            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            TitleTextboxCreate("PurchasePartyGroupWiseStandardDateRange2", MastList)


            Dim LvwItm1 As ListViewItem
            ' The array is reused for every row. It has 41 slots, but at most 10 cells are filled:
            ' for example, mode "Purchase And Purchase Return" with amounts and counts gives name
            ' 0, Unit 1, quantities 2–4, amounts 5–7 and counts 8–9.
            Dim Values(40) As String

            Call ClearFooterColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The header shows the group name taken from ReportFilters(10).
            Lbl_Header2.Text = "Account Group Name : " & ReportFilters(10)

            ' The same dates from ReportFilters(2) and (3) go through CDate here and again in
            ' every query below, so both must parse as dates.
            If AppGlobals.Comp_CompanyDateType = CompanyTypeAccounting Then
                Lbl_Header5.Text = "Date From : " & ConvertDate(CDate(ReportFilters(2))) & " To : " & ConvertDate(CDate(ReportFilters(3)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            Dim MastStr As String = ""
            Dim Recordset1, Recordset2 As ADODB.Recordset


            ' Selects accounts with mastertype 2 that appear as v150 on tran2 rows with trantype 1
            ' and vchtype 2, and whose parentgrp is in the code list that MasterName2Code returns
            ' for the group name. That list is inserted directly into the SQL text.
            MastStr = "select code,name from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype=2) and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(10), 1, 0) & ")"

            Recordset1 = New ADODB.Recordset
            Recordset1 = QueryExecutor.RunSqlQueryReturn(MastStr, 1)

            LoopCount = 1
            ' The RecordCount check also keeps the progress division below from running with a
            ' zero divisor.
            If Recordset1.RecordCount > 0 Then
                Do While Recordset1.EOF = False

                    ' The loop exits on its first pass if reportAbort is already True on entry, so
                    ' it has to be cleared before this method is called. Both exit paths of this
                    ' method set it True.
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If

                    ' Worked example with 3 accounts: 1/3*100 = 33.3, then 66.7, then 100. The
                    ' Double is converted implicitly when assigned to the bar.
                    PrgressBar.Value = (LoopCount / Recordset1.RecordCount) * 100
                    LoopCount += 1

                    ' VB locals declared inside a loop without initializers keep their values
                    ' between iterations. That is why the next statement zeroes each one for every
                    ' account.
                    Dim Sale_Vch, Sale_Return_Vch, Sale_Qty, Sale_Return_Qty, Nett_Sale_Qty, Sale_Amt, Sale_Return_Amt, Nett_Sale_Amt, OtherCharge, Nett_Instock As Double

                    Dim i As Integer
                    Sale_Vch = 0 : Sale_Return_Vch = 0 : Sale_Qty = 0 : Sale_Return_Qty = 0 : Nett_Sale_Qty = 0 : Sale_Amt = 0 : Sale_Return_Amt = 0 : Nett_Sale_Amt = 0 : OtherCharge = 0 : Nett_Instock = 0 : i = 0

                    ' Every subselect is tied to the account only through the code concatenated
                    ' into its text, not through t. So each outer row yields identical values, and
                    ' DISTINCT reduces them to one row. If the outer query matches no rows,
                    ' nothing comes back and all totals for this account stay zero.
                    MastStr = "select DISTINCT  " & _
                    "(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ") "

                    ' ReportFilters(0) must be "Y" or "N". Each branch appends the closing
                    ' parentheses, and "Y" also adds the mastercode2 filter built from the party
                    ' names in ReportFilters(1).
                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as m ) as salevch"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as m ) as salevch"
                    End If

                    ' Same pattern as the count above, but for vchtype 10. It fills srtnvch, which
                    ' goes to the return columns.
                    MastStr = MastStr + ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10)  and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ") "

                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as v ) as srtnvch"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as v ) as srtnvch"
                    End If


                    ' v145 is summed for vchtype 2 within the date range and goes to the "Purc.
                    ' Qty" cells.
                    MastStr = MastStr + ",(select sum(v145) FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where vchtype in (2) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ")"

                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleqty"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as saleqty"
                    End If


                    MastStr = MastStr + ",(select sum(v145) FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ") "


                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnqty"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as srtnqty"
                    End If


                    ' This subselect has no tran2 vchtype filter. It sums v145 over vouchers of
                    ' both types 2 and 10 together, so the nett figure is the sum of both as
                    ' stored, with their signs.
                    MastStr = MastStr + ",(select sum(v145) FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (2,10) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ")"

                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleqty"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as nettsaleqty"
                    End If


                    ' The same three sums are repeated for v3, which fills the amount columns.
                    MastStr = MastStr + ",(select sum(v3) FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ")"


                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleamt"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as saleamt"
                    End If


                    MastStr = MastStr + ",(select sum(v3) FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ")"

                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnamt"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as srtnamt"
                    End If


                    MastStr = MastStr + ",(select sum(v3) FROM tran2  WHERE v150 in (" & Recordset1.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (2,10) and dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ")"


                    If ReportFilters(0) = "Y" Then
                        MastStr = MastStr + " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleamt"
                    ElseIf ReportFilters(0) = "N" Then
                        MastStr = MastStr + ") as nettsaleamt"
                    End If


                    ' The outer row source filters on t.dated from tran2, while the subselects
                    ' filter on dated from tran1. Rows must pass the outer filter for any totals
                    ' to appear.
                    MastStr = MastStr + " FROM tran2 as t " & _
                     " WHERE t.v150 in (" & Recordset1.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10) " & _
                    " and t.dated >= " & AccountingDateFormat(CDate(ReportFilters(2)), 0, False) & "  and t.dated <= " & AccountingDateFormat(CDate(ReportFilters(3)), 0, False) & ""

                    If ReportFilters(0) = "Y" Then

                        ' Only the outer query takes the party filter on "Y". On "N" nothing is
                        ' added, unlike the subselects, which must close their parentheses either
                        ' way.
                        MastStr = MastStr + " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"

                    End If

                    Recordset2 = New ADODB.Recordset
                    Recordset2 = QueryExecutor.RunSqlQueryReturn(MastStr, 1)
                    ' The loop adds up every returned row, although the DISTINCT above normally
                    ' yields at most one.
                    Do While Recordset2.EOF = False

                        ' SUM over no matching rows gives NULL, which is skipped here, so the
                        ' total stays 0. COUNT gives 0 rather than NULL.
                        If IsDBNull(Recordset2.Fields("salevch").Value) = False Then
                            Sale_Vch += Recordset2.Fields("salevch").Value
                        End If

                        If IsDBNull(Recordset2.Fields("srtnvch").Value) = False Then
                            Sale_Return_Vch += Recordset2.Fields("srtnvch").Value
                        End If


                        ' Both branches add the value unchanged, so negative sums keep their sign.
                        If IsDBNull(Recordset2.Fields("saleqty").Value) = False Then
                            If Recordset2.Fields("saleqty").Value < 0 Then
                                Sale_Qty += (Recordset2.Fields("saleqty").Value)
                            Else
                                Sale_Qty += Recordset2.Fields("saleqty").Value
                            End If
                        End If

                        If IsDBNull(Recordset2.Fields("srtnqty").Value) = False Then
                            If Recordset2.Fields("srtnqty").Value < 0 Then
                                Sale_Return_Qty += (Recordset2.Fields("srtnqty").Value)
                            Else
                                Sale_Return_Qty += Recordset2.Fields("srtnqty").Value
                            End If
                        End If

                        If IsDBNull(Recordset2.Fields("nettsaleqty").Value) = False Then
                            If Recordset2.Fields("nettsaleqty").Value < 0 Then
                                Nett_Sale_Qty += (Recordset2.Fields("nettsaleqty").Value)
                            Else
                                Nett_Sale_Qty += Recordset2.Fields("nettsaleqty").Value
                            End If
                        End If

                        If IsDBNull(Recordset2.Fields("saleamt").Value) = False Then
                            Sale_Amt += Recordset2.Fields("saleamt").Value
                        End If

                        If IsDBNull(Recordset2.Fields("srtnamt").Value) = False Then
                            Sale_Return_Amt += Recordset2.Fields("srtnamt").Value
                        End If

                        If IsDBNull(Recordset2.Fields("nettsaleamt").Value) = False Then
                            Nett_Sale_Amt += Recordset2.Fields("nettsaleamt").Value
                        End If

                        Recordset2.MoveNext()
                    Loop

                    ' Clears the slots left over from the previous account's row, so cells this
                    ' row does not fill come out blank.
                    Values(0) = ""
                    Values(1) = ""
                    Values(2) = ""
                    Values(3) = ""
                    Values(4) = ""
                    Values(5) = ""
                    Values(6) = ""
                    Values(7) = ""
                    Values(8) = ""
                    Values(9) = ""
                    Values(10) = ""
                    Values(11) = ""
                    Values(12) = ""
                    Values(13) = ""
                    Values(14) = ""
                    Values(15) = ""
                    Values(16) = ""
                    Values(17) = ""
                    Values(18) = ""
                    Values(19) = ""
                    Values(20) = ""


                    i = 0

                    ' Cell 0 is the account name and cell 1 is the literal "Unit"; the figures
                    ' start at index 2.
                    Values(i) = Recordset1.Fields("name").Value

                    i = i + 1
                    Values(i) = "Unit"
                    i = i + 1

                    ' This follows the same mode branches as the column setup, so i ends up
                    ' pointing at the matching column. A blank footer slot is seeded with 0 before
                    ' CDbl. For example, a footer of 10 plus a row value of 2.5 gives 12.5, which
                    ' is passed to ConvV.
                    If ReportFilters(7) = "Nett Purchase" Then
                        Values(i) = ConvV(Nett_Sale_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Nett_Sale_Qty, 2)

                        i = i + 1
                    ElseIf ReportFilters(7) = "Purchase And Purchase Return" Then

                        ' Quantity order for this mode is purchase, return, then nett. It matches
                        ' the three headings added for it.
                        Values(i) = ConvV(Sale_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Qty, 2)

                        i = i + 1

                        Values(i) = ConvV(Sale_Return_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Qty, 2)

                        i = i + 1

                        Values(i) = ConvV(Nett_Sale_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Nett_Sale_Qty, 2)

                        i = i + 1
                    ElseIf ReportFilters(7) = "Purchase Only" Then

                        Values(i) = ConvV(Sale_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Qty, 2)

                        i = i + 1
                    ElseIf ReportFilters(7) = "Purchase Return Only" Then

                        Values(i) = ConvV(Sale_Return_Qty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Qty, 2)

                        i = i + 1
                    End If


                    ' The amount cells continue from the index where the quantity cells stopped.
                    ' For "Purchase Only" with amounts, that is cell 3.
                    If ReportFilters(5) = "Y" Then
                        If ReportFilters(7) = "Nett Purchase" Then

                            Values(i) = ConvV(Nett_Sale_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Nett_Sale_Amt, 2)

                            i = i + 1

                        ElseIf ReportFilters(7) = "Purchase And Purchase Return" Then

                            Values(i) = ConvV(Sale_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Amt, 2)

                            i = i + 1

                            Values(i) = ConvV(Sale_Return_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Amt, 2)

                            i = i + 1

                            Values(i) = ConvV(Nett_Sale_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Nett_Sale_Amt, 2)

                            i = i + 1
                        ElseIf ReportFilters(7) = "Purchase Only" Then
                            Values(i) = ConvV(Sale_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Amt, 2)
                            i = i + 1
                        ElseIf ReportFilters(7) = "Purchase Return Only" Then
                            Values(i) = ConvV(Sale_Return_Amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Amt, 2)
                            i = i + 1
                        End If
                    End If
                    ' Voucher-count cells come last. For "Nett Purchase" two counts are written,
                    ' matching the two count columns added for that mode.
                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(7) = "Nett Purchase" Then
                            Values(i) = ConvV(Sale_Vch, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Vch, 2)
                            i = i + 1
                            Values(i) = ConvV(Sale_Return_Vch, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            ' i is not advanced after the last count, because no cell follows it.
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Vch, 2)
                        ElseIf ReportFilters(7) = "Purchase And Purchase Return" Then
                            Values(i) = ConvV(Sale_Vch, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Vch, 2)
                            i = i + 1
                            Values(i) = ConvV(Sale_Return_Vch, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Vch, 2)
                        ElseIf ReportFilters(7) = "Purchase Only" Then
                            Values(i) = ConvV(Sale_Vch, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Vch, 2)
                        ElseIf ReportFilters(7) = "Purchase Return Only" Then
                            Values(i) = ConvV(Sale_Return_Vch, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = ConvV(CDbl(Throw_Total_Footer(i)) + Sale_Return_Vch, 2)
                        End If
                    End If
                    ' Each element of Values becomes a cell of the row, starting with the name.
                    LvwItm1 = New ListViewItem(Values)
                    ' Semicolon-separated fields in a fixed order: the account name, the party
                    ' names from ReportFilters(1), and the start and end dates from
                    ' ReportFilters(2) and (3), mixed with literal markers. Anything that reads
                    ' this tag by position depends on that order.
                    LvwItm1.Tag = "DateVchPartyTransPurc" & ";" & Recordset1.Fields("name").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(3) & ";" & "Name" & ";" & "Main" & ";" & "Y" & ";"


                    MastList.Items.Add(LvwItm1)

                    ' Without this step the account loop would never reach EOF.
                    Recordset1.MoveNext()
                Loop
            End If
        End If

        ' This runs after either branch. It leaves reportAbort set, so a load still running in
        ' another call stops at its next check. It also hides the progress bar and lets the form
        ' refresh.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
