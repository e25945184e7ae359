' Builds an item-wise purchase analysis in a details ListView for each item whose parent group is
' the group named in ReportFilters(12), over the date range in ReportFilters(2) and
' ReportFilters(3). Header labels and columns are laid out first from the filter flags, then one
' aggregate SQL query per item gathers voucher counts, quantities, amounts and GST for voucher
' types 2 and 10, and the result becomes one row while running column totals build up in
' Throw_Total_Footer. Columns and row cells are produced in the same order (quantities, amounts
' with average price, GST, voucher counts), so the two must change together. The shared flags
' AppGlobals.reportAbort and AppGlobals.tmpentercnt and the caller's ReportReload value decide
' whether a call rebuilds the list or only resets the progress display.
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Partial Public Class MixReport

        ''' <summary>
        ''' ReportFilters is read by position: (0) is "Y" or "N" for filtering on the material
        ''' center whose name is in (1), (2) and (3) are the start and end dates, (5) is only copied
        ''' into each row's Tag, (6), (8) and (10) switch the amount, GST and voucher-count column
        ''' groups on with "Y", (7) set to "Y" keeps items with zero quantities, (9) picks one of
        ''' four quantity modes and (12) names the item group. ReportReload is ByRef so the caller
        ''' sees it set to True after a rebuild.
        ''' </summary>
        Public Sub loadPurchaseItemGroupWiseStandardDateRange2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
            ' Compared with AppGlobals.Comp_CompanyDateType further down to decide whether the
            ' header dates go through DesignYearFormat or through CDate and a fixed day-month-year
            ' pattern.
            Const CalType_BS As String = CompanyDateTypeAD
            Dim i As Long
            ' Used for every name-to-code lookup: the item group for the item query, and the
            ' material center for each filtered subquery.
            Dim objGPack As GALRAZO.MasterService = AppGlobals.MasterData
            Dim Itm1() As String
            Dim lvi As ListViewItem
            ' Per-item totals copied out of the aggregate query. They are reset at the top of each
            ' item pass so an item whose query returns no rows shows zeros instead of the previous
            ' item's figures.
            Dim salevch, srtnvch, saleqty, srtnqty, nettsaleqty, saleamt, srtnamt, nettsaleamt, salegstamt, srtngstamt As Double
            Dim rsrep1 As ADODB.Recordset
            Dim rsrep2 As ADODB.Recordset

            ' With refresh ticked and a load already done, the whole rebuild is skipped and the
            ' list keeps its current rows; only the closing flag and progress-bar steps run, both
            ' here and again after the End If.
            If RefreshReport.Checked = True And ReportReload = True Then
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                System.Windows.Forms.Application.DoEvents()
            Else

                ' Set before any work so that the next call, if RefreshReport is ticked, takes the
                ' short path above instead of rebuilding.
                ReportReload = True

                ' The heading text is fixed; nothing in the filters changes it.
                LableHading.Text = "Purchase Analysis"

                ' Items and columns are both cleared because the column set depends on the current
                ' filters and can differ from the previous run.
                MastList.Items.Clear()
                MastList.Columns.Clear()
                MastList.Refresh()

                ' Called before the specific header lines below, so the material-center and date
                ' texts assigned afterwards are what remain on Lbl_Header4 and Lbl_Header3.
                Call ReportHeader2222(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                ' The material-center line is written only when the filter is active; otherwise
                ' Lbl_Header4 keeps whatever ReportHeader2222 left there.
                If ReportFilters(0) = "Y" Then
                    Lbl_Header4.Text = "Material Center : " & ReportFilters(1)
                End If

                ''''' Date '''''''''
                If AppGlobals.Comp_CompanyDateType = CalType_BS Then
                    ' In this branch the raw filter strings are handed to DesignYearFormat without
                    ' CDate, so the date filters need not parse as Gregorian dates for the header.
                    Lbl_Header3.Text = "Date From : " & DesignYearFormat(ReportFilters(2)) & " To : " & DesignYearFormat(ReportFilters(3))
                Else
                    ' Here the filters must parse with CDate; the same strings are later passed
                    ' through CDate again for every SQL date bound, so an unparsable date fails at
                    ' both points.
                    Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                End If

                ' The first three columns (group/item name, HSN code, unit) are always present and
                ' match cells 0 to 2 of every row built below.
                MastList.Columns.Add("Item Group Name", 240, HorizontalAlignment.Left)
                MastList.Columns.Add("Hsncode", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)

                ' The mode text in ReportFilters(9) must match one of these four strings exactly;
                ' any other value adds no quantity columns, and the row-building code likewise
                ' adds no quantity cells, so the two stay aligned.
                If ReportFilters(9) = "Nett Purchase" Then
                    MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Purchase Only" Then
                    MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                    MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
                End If

                ' Each amount group ends with an Avg Price column, which the row code fills with
                ' amount divided by quantity for the same mode.
                If ReportFilters(6) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                End If

                ' Nett mode shows the purchase and return GST totals separately because GST is
                ' summed per voucher type; there is no single nett GST figure.
                If ReportFilters(8) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                    End If
                End If


                ' Voucher-count columns are narrower (60) than the others. With every flag on in
                ' the combined mode there are 3 + 3 + 4 + 2 + 2 = 14 columns, exactly the 14 slots
                ' of Itm1 (indexes 0 to 13).
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                        MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                        MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
                    End If
                End If



                ' Details view is required for the added columns and sub-items to appear at all.
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' Runs only after every column exists, with a fixed key naming this report, so any
                ' stored widths apply to the final column set rather than the defaults passed to
                ' Columns.Add.
                Call setColumnWidth("PurchaseItemGroupWiseStandardDateRange", MastList)

                Dim hsncode As String

                ' Fourteen slots, indexes 0 to 13, which is the largest column count the flags can
                ' produce; the array is reused for every row.
                ReDim Itm1(13)

                Dim sSql As String
                Dim rsrep As ADODB.Recordset

                ' One row per item under the chosen group: code, name, HSN from column t5, and the
                ' unit name looked up in master1 through the item's v1 code. The group code
                ' returned by MasterName2Code is appended unquoted, so it must be a bare numeric
                ' literal.
                sSql = "select code,name,t5 as hsncode , (select name from master1 as m1  where code = master1.v1)as unit from master1 where parentgrp=" & objGPack.MasterName2Code(ReportFilters(12), 5, 0) & ""
                rsrep1 = New ADODB.Recordset
                ' The recordset created on the previous line is replaced by the one QueryExecutor
                ' returns.
                rsrep1 = QueryExecutor.RunSqlQueryReturn(sSql, 1)

                ' i counts items for the progress bar and starts at 1, so the first item already
                ' shows a non-zero share.
                i = 1
                hsncode = ""

                ' One pass per item; each pass issues its own aggregate query, so run time grows
                ' with the number of items in the group.
                While rsrep1.EOF = False
                    ' Checked once per item before any work on it. Because this method sets
                    ' reportAbort to True on exit, the caller must reset it to False before a
                    ' rebuild, or the loop stops on the first item and the list stays empty.
                    If AppGlobals.reportAbort = True Then
                        Exit While
                    End If

                    ' Percentage of items reached: with RecordCount 4, the passes set 25, 50, 75
                    ' and 100. The result is a Double assigned to the bar's Value.
                    PrgressBar.Value = (i / rsrep1.RecordCount) * 100
                    i = i + 1

                    ' All ten totals go back to zero so an item with no matching transactions
                    ' contributes zeros to its row and to the footer.
                    salevch = 0
                    srtnvch = 0
                    saleqty = 0
                    srtnqty = 0
                    nettsaleqty = 0
                    saleamt = 0
                    srtnamt = 0
                    nettsaleamt = 0
                    salegstamt = 0
                    srtngstamt = 0


                    ' The main SELECT groups nothing; every column after mastercode1 is a scalar
                    ' subquery that does not refer to the outer row, so each returned row carries
                    ' the same ten values.
                    sSql = "select DISTINCT mastercode1 "
                    ' Purchase voucher count: distinct vchcode values in tran2 for this item with
                    ' vchtype 2, kept only when the same vchcode appears in tran1 as type 2 dated
                    ' within the range. Counting distinct vouchers means an item on three lines of
                    ' one voucher counts once.
                    sSql = sSql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ") "
                    ' The closing parentheses and alias are completed in both branches; with the
                    ' filter on, tran2 rows are further limited to the material center's code in
                    ' mastercode2.
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as m ) as salevch"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as m ) as salevch"
                    End If

                    ' Same count for vchtype 10, feeding the return voucher columns; the alias v
                    ' replaces m only to keep derived-table names unique inside one statement.
                    sSql = sSql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10)  and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ") "
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as v ) as srtnvch"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as v ) as srtnvch"
                    End If

                    ' Purchase quantity is the sum of v145 over tran2 lines with trantype 1 and
                    ' vchtype 2 whose voucher lies in the date range; SUM over no rows yields
                    ' NULL, which the reading code turns into 0.
                    sSql = sSql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where vchtype in (2)  and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleqty"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as saleqty"
                    End If

                    ' Return quantity: the same sum restricted to vchtype 10.
                    sSql = sSql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ") "
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnqty"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as srtnqty"
                    End If

                    ' Nett quantity is one signed sum of v145 across both voucher types in (2,10);
                    ' nothing here subtracts returns, so it equals purchases minus returns only
                    ' when the stored values for the two types carry opposite signs.
                    sSql = sSql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (2,10) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleqty"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as nettsaleqty"
                    End If

                    ' Purchase amount: sum of v3 on the same line selection as the purchase
                    ' quantity.
                    sSql = sSql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleamt"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as saleamt"
                    End If

                    ' Return amount: sum of v3 for vchtype 10.
                    sSql = sSql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnamt"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as srtnamt"
                    End If

                    ' Nett amount, like nett quantity, is a single signed sum of v3 over both
                    ' voucher types.
                    sSql = sSql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (2,10) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleamt"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as nettsaleamt"
                    End If

                    ' GST comes from gstsummary, matched by itemcode, and adds the IGST, CGST and
                    ' SGST columns of each matching row for vchtype 2. With the material-center
                    ' filter the same mastercode2 condition is applied to this table.
                    sSql = sSql & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & rsrep1.Fields("code").Value & ")" & " and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as salegstamt"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as salegstamt"
                    End If

                    ' Return GST: the same three-part sum for vchtype 10.
                    sSql = sSql & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & rsrep1.Fields("code").Value & ")" & " and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) and dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ")"
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtngstamt"
                    ElseIf ReportFilters(0) = "N" Then
                        sSql = sSql & ") as srtngstamt"
                    End If

                    ' The outer FROM decides whether any row comes back: it needs at least one
                    ' trantype 1 line of this item with vchtype 2 or 10 whose own dated value in
                    ' tran2 is inside the range. DISTINCT mastercode1 with a single code gives at
                    ' most one row.
                    sSql = sSql & " FROM tran2 as t  WHERE t.mastercode1 in (" & rsrep1.Fields("code").Value & ")" & " and t.trantype=1 and t.vchtype in (2,10)  and t.dated >= " & FormatSqlDate(CDate(ReportFilters(2)), 0, False) & "  and t.dated <= " & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & ""
                    ' Only the "Y" case narrows the outer query; no closing parenthesis is needed
                    ' here because the outer WHERE has none open.
                    If ReportFilters(0) = "Y" Then
                        sSql = sSql & " and t.mastercode2 in (" & objGPack.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                    End If

                    rsrep2 = New ADODB.Recordset
                    ' The recordset created on the previous line is replaced by the one
                    ' QueryExecutor returns.
                    rsrep2 = QueryExecutor.RunSqlQueryReturn(sSql, 1)

                    ' Each field is copied on every row, so with more than one row the last one
                    ' read wins; with no row the zeros set earlier remain.
                    While rsrep2.EOF = False

                        ' DBNull from an empty COUNT source or SUM is mapped to 0 for every field,
                        ' so later arithmetic never sees a null.
                        If IsDBNull(rsrep2.Fields("salevch").Value) = False Then
                            salevch = rsrep2.Fields("salevch").Value
                        Else
                            salevch = 0
                        End If

                        If IsDBNull(rsrep2.Fields("srtnvch").Value) = False Then
                            srtnvch = rsrep2.Fields("srtnvch").Value
                        Else
                            srtnvch = 0
                        End If

                        ' Quantities are stored as absolute values: a summed v145 of -12.5 becomes
                        ' 12.5. Amounts, GST and counts are copied with their sign unchanged.
                        If IsDBNull(rsrep2.Fields("saleqty").Value) = False Then
                            If rsrep2.Fields("saleqty").Value < 0 Then
                                saleqty = rsrep2.Fields("saleqty").Value * (-1)
                            Else
                                saleqty = rsrep2.Fields("saleqty").Value
                            End If
                        Else
                            saleqty = 0
                        End If

                        If IsDBNull(rsrep2.Fields("srtnqty").Value) = False Then
                            If rsrep2.Fields("srtnqty").Value < 0 Then
                                srtnqty = rsrep2.Fields("srtnqty").Value * (-1)
                            Else
                                srtnqty = rsrep2.Fields("srtnqty").Value
                            End If
                        Else
                            srtnqty = 0
                        End If

                        ' The nett quantity is made positive only after summation, so a signed sum
                        ' of -7 is shown as 7 and later used as a positive divisor for the average
                        ' price.
                        If IsDBNull(rsrep2.Fields("nettsaleqty").Value) = False Then
                            If rsrep2.Fields("nettsaleqty").Value < 0 Then
                                nettsaleqty = rsrep2.Fields("nettsaleqty").Value * (-1)
                            Else
                                nettsaleqty = rsrep2.Fields("nettsaleqty").Value
                            End If
                        Else
                            nettsaleqty = 0
                        End If

                        ' Amounts keep their sign, so the average price for a negative amount
                        ' comes out negative, for example -1500 / 12 = -125.
                        If IsDBNull(rsrep2.Fields("saleamt").Value) = False Then
                            saleamt = rsrep2.Fields("saleamt").Value
                        Else
                            saleamt = 0
                        End If

                        If IsDBNull(rsrep2.Fields("srtnamt").Value) = False Then
                            srtnamt = rsrep2.Fields("srtnamt").Value
                        Else
                            srtnamt = 0
                        End If

                        If IsDBNull(rsrep2.Fields("nettsaleamt").Value) = False Then
                            nettsaleamt = rsrep2.Fields("nettsaleamt").Value
                        Else
                            nettsaleamt = 0
                        End If

                        If IsDBNull(rsrep2.Fields("salegstamt").Value) = False Then
                            salegstamt = rsrep2.Fields("salegstamt").Value
                        Else
                            salegstamt = 0
                        End If

                        If IsDBNull(rsrep2.Fields("srtngstamt").Value) = False Then
                            srtngstamt = rsrep2.Fields("srtngstamt").Value
                        Else
                            srtngstamt = 0
                        End If

                        ' Advances to the next row; without it this inner loop would never reach
                        ' EOF.
                        rsrep2.MoveNext()

                    End While

                    ' Every slot is blanked because Itm1 is shared across items; a row with fewer
                    ' columns than the previous one would otherwise carry old values in its
                    ' trailing slots.
                    Itm1(0) = ""
                    Itm1(1) = ""
                    Itm1(2) = ""
                    Itm1(3) = ""
                    Itm1(4) = ""
                    Itm1(5) = ""
                    Itm1(6) = ""
                    Itm1(7) = ""
                    Itm1(8) = ""
                    Itm1(9) = ""
                    Itm1(10) = ""
                    Itm1(11) = ""
                    Itm1(12) = ""
                    Itm1(13) = ""

                    ' Reset per item so a null HSN on this item does not show the previous item's
                    ' code.
                    hsncode = ""

                    ' Only non-null HSN values are copied; a null leaves the empty string set just
                    ' above.
                    If IsDBNull(rsrep1.Fields("hsncode").Value) = False Then
                        hsncode = rsrep1.Fields("hsncode").Value
                    End If

                    ' Running cell index for this row; each filled cell advances it so the next
                    ' value lands under the matching column, and the same index selects the footer
                    ' total to add to.
                    Dim PerticularLastCol As Integer = 0
                    Dim ReportMode As String = ""

                    ' With ReportFilters(7) set to "Y" every item gets a row, including items with
                    ' no purchases or returns; otherwise the Else branch keeps only items with a
                    ' non-zero quantity.
                    If ReportFilters(7) = "Y" Then

                        ' Name, HSN and unit always occupy cells 0, 1 and 2, matching the three
                        ' fixed columns.
                        Itm1(PerticularLastCol) = rsrep1.Fields("name").Value
                        PerticularLastCol = PerticularLastCol + 1

                        Itm1(PerticularLastCol) = hsncode
                        PerticularLastCol = PerticularLastCol + 1

                        ' Prefixing "" turns a DBNull unit into an empty string instead of a
                        ' runtime error.
                        Itm1(PerticularLastCol) = "" & rsrep1.Fields("unit").Value
                        PerticularLastCol = PerticularLastCol + 1

                        ' Quantity cells follow the same four-way choice as the columns built
                        ' earlier, so cell positions line up with headers.
                        If ReportFilters(9) = "Nett Purchase" Then

                            Itm1(PerticularLastCol) = FormatDecimal(nettsaleqty, 2)
                            ' A blank footer slot is seeded with 0 before adding, since CDbl
                            ' cannot convert an empty string.
                            If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                            ' The footer keeps each total as text: it is parsed with CDbl, the
                            ' value added, and the sum passed back through FormatDecimal with 2
                            ' places. Starting from blank, adding 12.5 and then 3 leaves the slot
                            ' holding the formatted 15.5.
                            Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleqty, 2)
                            PerticularLastCol = PerticularLastCol + 1

                        ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                            Itm1(PerticularLastCol) = FormatDecimal(saleqty, 2)
                            If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                            Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleqty, 2)
                            PerticularLastCol = PerticularLastCol + 1

                            Itm1(PerticularLastCol) = FormatDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                            Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnqty, 2)
                            PerticularLastCol = PerticularLastCol + 1

                            Itm1(PerticularLastCol) = FormatDecimal(nettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                            Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleqty, 2)
                            PerticularLastCol = PerticularLastCol + 1

                        ElseIf ReportFilters(9) = "Purchase Only" Then
                            Itm1(PerticularLastCol) = FormatDecimal(saleqty, 2)
                            If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                            Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleqty, 2)
                            PerticularLastCol = PerticularLastCol + 1

                        ElseIf ReportFilters(9) = "Purchase Return Only" Then
                            Itm1(PerticularLastCol) = FormatDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                            Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnqty, 2)
                            PerticularLastCol = PerticularLastCol + 1

                        End If

                        ' Amount cells only when the amount flag is set, in the same order as the
                        ' amount columns: the amounts for the mode followed by one average price.
                        If ReportFilters(6) = "Y" Then
                            If ReportFilters(9) = "Nett Purchase" Then
                                Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                ' Average price is amount divided by quantity, for example 1500 /
                                ' 12 = 125. A zero quantity shows 0 instead of dividing, which
                                ' also keeps the footer parseable.
                                If nettsaleqty <> 0 Then
                                    Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    ' The footer for the average column sums per-row averages
                                    ' rather than dividing total amount by total quantity, so rows
                                    ' at 125 and 80 give 205.
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt / nettsaleqty, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                Else
                                    ' The zero branch still advances the index and seeds the
                                    ' footer slot so later cells keep their positions.
                                    Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                End If

                            ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                ' The combined mode writes purchase amount, return amount, nett
                                ' amount and then the average of nett amount over nett quantity.
                                Itm1(PerticularLastCol) = FormatDecimal(saleamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                Itm1(PerticularLastCol) = FormatDecimal(srtnamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnamt, 2)
                                PerticularLastCol = PerticularLastCol + 1


                                Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                If nettsaleqty <> 0 Then
                                    Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt / nettsaleqty, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                Else
                                    Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                End If

                            ElseIf ReportFilters(9) = "Purchase Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(saleamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                ' Purchase-only averages use the purchase amount and purchase
                                ' quantity, not the nett figures.
                                If saleqty <> 0 Then
                                    Itm1(PerticularLastCol) = FormatDecimal(saleamt / saleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleamt / saleqty, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                Else
                                    Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                End If

                            ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                ' Return-only averages use the return amount over the return
                                ' quantity.
                                Itm1(PerticularLastCol) = FormatDecimal(srtnamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                If srtnqty <> 0 Then
                                    Itm1(PerticularLastCol) = FormatDecimal(srtnamt / srtnqty, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnamt / srtnqty, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                Else
                                    Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                    PerticularLastCol = PerticularLastCol + 1
                                End If

                            End If
                        End If

                        ' GST cells follow the amount cells and mirror the GST column layout for
                        ' each mode.
                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(9) = "Nett Purchase" Then
                                Itm1(PerticularLastCol) = FormatDecimal(salegstamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salegstamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                Itm1(PerticularLastCol) = FormatDecimal(srtngstamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtngstamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                Itm1(PerticularLastCol) = FormatDecimal(salegstamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salegstamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                Itm1(PerticularLastCol) = FormatDecimal(srtngstamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtngstamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            ElseIf ReportFilters(9) = "Purchase Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(salegstamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salegstamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(srtngstamt, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtngstamt, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            End If
                        End If

                        ' Voucher counts are the final cells of the row; they pass through
                        ' FormatDecimal with 2 places like the other figures, so a count of 3 is
                        ' formatted the same way as the decimal values.
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(9) = "Nett Purchase" Then
                                ' In the two-count modes the purchase count comes first, matching
                                ' the column order added earlier.
                                Itm1(PerticularLastCol) = FormatDecimal(salevch, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salevch, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                Itm1(PerticularLastCol) = FormatDecimal(srtnvch, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnvch, 2)


                            ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                Itm1(PerticularLastCol) = FormatDecimal(salevch, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salevch, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                Itm1(PerticularLastCol) = FormatDecimal(srtnvch, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnvch, 2)

                            ElseIf ReportFilters(9) = "Purchase Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(salevch, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salevch, 2)

                            ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(srtnvch, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnvch, 2)

                            End If
                        End If

                        ' Builds the row from all 14 slots; slots past the last filled cell hold
                        ' the empty strings set at the start of this item.
                        lvi = New ListViewItem(Itm1)

                        ' The Tag is 17 semicolon-terminated values: a fixed keyword, the item
                        ' name, fixed markers, the material-center name, the start date, the end
                        ' date, ReportFilters(5), "Main", and the amount and GST flags. Field
                        ' positions are fixed, so anything reading the tag must use the same
                        ' order.
                        lvi.Tag = "DateVchItemTransPurc;" & rsrep1.Fields("name").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Main" & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";"

                        ' Rows are appended in the order the item query returned them; the query
                        ' has no ORDER BY.
                        MastList.Items.Add(lvi)

                    Else

                        ' The test uses the absolute quantities, so an item with only amounts or
                        ' GST and zero quantities is left out, and the footer totals exclude it as
                        ' well.
                        If saleqty <> 0 Or srtnqty <> 0 Then

                            ' This branch repeats the row-building steps of the branch above cell
                            ' for cell, so any change to the row layout has to be made in both
                            ' places.
                            Itm1(PerticularLastCol) = rsrep1.Fields("name").Value
                            PerticularLastCol = PerticularLastCol + 1

                            Itm1(PerticularLastCol) = hsncode
                            PerticularLastCol = PerticularLastCol + 1

                            Itm1(PerticularLastCol) = "" & rsrep1.Fields("unit").Value
                            PerticularLastCol = PerticularLastCol + 1

                            ' Quantity cells for the chosen mode, as in the always-show branch.
                            If ReportFilters(9) = "Nett Purchase" Then
                                Itm1(PerticularLastCol) = FormatDecimal(nettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleqty, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                Itm1(PerticularLastCol) = FormatDecimal(saleqty, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleqty, 2)
                                PerticularLastCol = PerticularLastCol + 1

                                Itm1(PerticularLastCol) = FormatDecimal(srtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnqty, 2)
                                PerticularLastCol = PerticularLastCol + 1


                                Itm1(PerticularLastCol) = FormatDecimal(nettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleqty, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            ElseIf ReportFilters(9) = "Purchase Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(saleqty, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleqty, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                Itm1(PerticularLastCol) = FormatDecimal(srtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnqty, 2)
                                PerticularLastCol = PerticularLastCol + 1

                            End If

                            ' Amount and average-price cells, with the same zero-quantity guard.
                            If ReportFilters(6) = "Y" Then
                                If ReportFilters(9) = "Nett Purchase" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    ' Because this branch is entered only when saleqty or srtnqty
                                    ' is non-zero, nettsaleqty can still be zero (for example
                                    ' equal purchases and returns), so the guard is still needed.
                                    If nettsaleqty <> 0 Then
                                        Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt / nettsaleqty, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    Else
                                        Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    End If

                                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(saleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    Itm1(PerticularLastCol) = FormatDecimal(srtnamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    If nettsaleqty <> 0 Then
                                        Itm1(PerticularLastCol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + nettsaleamt / nettsaleqty, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    Else
                                        Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    End If

                                ElseIf ReportFilters(9) = "Purchase Only" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(saleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    If saleqty <> 0 Then
                                        Itm1(PerticularLastCol) = FormatDecimal(saleamt / saleqty, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + saleamt / saleqty, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    Else
                                        Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    End If

                                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(srtnamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    If srtnqty <> 0 Then
                                        Itm1(PerticularLastCol) = FormatDecimal(srtnamt / srtnqty, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnamt / srtnqty, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    Else
                                        Itm1(PerticularLastCol) = FormatDecimal(0, 2)
                                        If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                        Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + 0, 2)
                                        PerticularLastCol = PerticularLastCol + 1
                                    End If

                                End If
                            End If

                            ' GST cells, mirroring the column order.
                            If ReportFilters(8) = "Y" Then
                                If ReportFilters(9) = "Nett Purchase" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(salegstamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salegstamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    Itm1(PerticularLastCol) = FormatDecimal(srtngstamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtngstamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(salegstamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salegstamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    Itm1(PerticularLastCol) = FormatDecimal(srtngstamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtngstamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                ElseIf ReportFilters(9) = "Purchase Only" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(salegstamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salegstamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(srtngstamt, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtngstamt, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                End If

                            End If


                            ' Voucher-count cells close the row, as in the other branch.
                            If ReportFilters(10) = "Y" Then
                                If ReportFilters(9) = "Nett Purchase" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(salevch, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salevch, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    Itm1(PerticularLastCol) = FormatDecimal(srtnvch, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnvch, 2)


                                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(salevch, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salevch, 2)
                                    PerticularLastCol = PerticularLastCol + 1

                                    Itm1(PerticularLastCol) = FormatDecimal(srtnvch, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnvch, 2)

                                ElseIf ReportFilters(9) = "Purchase Only" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(salevch, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + salevch, 2)

                                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                                    Itm1(PerticularLastCol) = FormatDecimal(srtnvch, 2)
                                    If Len(Trim(Throw_Total_Footer(PerticularLastCol))) = 0 Then Throw_Total_Footer(PerticularLastCol) = 0
                                    Throw_Total_Footer(PerticularLastCol) = FormatDecimal(CDbl(Throw_Total_Footer(PerticularLastCol)) + srtnvch, 2)

                                End If

                            End If

                            ' Built only for items that passed the quantity test; skipped items
                            ' add nothing to the list or footer.
                            lvi = New ListViewItem(Itm1)

                            ' Same 17-value Tag layout as the rows in the always-show branch.
                            lvi.Tag = "DateVchItemTransPurc;" & rsrep1.Fields("name").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Main" & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";"

                            MastList.Items.Add(lvi)

                        End If
                    End If

                    ' Moves to the next item; the abort check at the top of the loop is the only
                    ' early exit.
                    rsrep1.MoveNext()

                End While

            End If

            ' These closing steps run on both paths, after a full rebuild and after the skipped
            ' refresh.
            AppGlobals.tmpentercnt = True
            ' Leaves reportAbort True, which is why a caller must clear it before the next rebuild
            ' or the item loop exits at once.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form handle pending messages so the hidden progress bar and new rows are
            ' drawn before control returns.
            System.Windows.Forms.Application.DoEvents()

        End Sub


End Class
