' Builds a one-party, all-items sales analysis in a ListView. It sets header labels from the
' filter list and adds columns chosen by the mode text in ReportFilters(5) and the Y flags in
' ReportFilters(8), (9) and (10). It then walks every item master that has any vchtype 9 or 3
' transaction and runs one aggregate query per item that returns voucher counts, quantities,
' amounts and GST sums for the chosen party, date range and optional material center. Each item's
' values fill a row array in the same column order and are added into the matching slot of
' Throw_Total_Footer, and after the loop the footer average price is recomputed from the footer
' totals. When the refresh box is checked and ReportReload is already True, the list is kept as it
' is and only the progress and abort state are reset.
Partial Public Class MixReport


#Region "Sales Analysis Bill - One Party - All Items"

    ''' <summary>
    ''' Every argument is ByRef, and ReportReload and Throw_Total_Footer are written back to the
    ''' caller. ReportFilters is read by position: 0 account name, 1 the Y/N material center switch
    ''' with 2 its name, 3 and 4 the date range, 5 the mode text, 6 an SQL expression for the item
    ''' name and sort order, 7 Y to list items even without movement, 8 amounts, 9 GST, 10 voucher
    ''' counts, and 12 and 13, which are only copied into the row tag.
    ''' </summary>
    Public Sub loadOneParty_AllItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType further down to pick how the From and To
        ' dates are printed in the header.
        Const fnDateTypeLocal As String = CompanyDateTypeAD
        ' Progress counter for the item loop; it is a Long so it can be divided by the record
        ' count without integer overflow.
        Dim i As Long
        '============================================================================================================
        'Refresh Report Execute after Click the Back Button
        '============================================================================================================

        If RefreshReport.Checked And ReportReload = True Then
            ' Short path: with the refresh box checked and a report already built, nothing is
            ' requeried, so whatever the ListView and footer array hold stays on screen. These
            ' four steps also run again at the end of the method.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as built, so a later call with the refresh box checked takes the
            ' short path above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "One Party - All Items Sale Analysis"
            ' Items and columns are both cleared because the column set depends on the mode and
            ' flags and may differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before any header text is set, so the labels assigned below are not wiped. It
            ' also receives Throw_Total_Footer, whose slots are later added to column by column.
            Call SalesAnalysis_Lbl_Clear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(0) is the account name; the same value is turned into codes for the
            ' party filter in every subquery.
            Lbl_Header2.Text = "Account Name  : " & ReportFilters(0)
            ' Header4 is written only when the material center filter is on; otherwise it keeps
            ' whatever the clearing call left in it.
            If ReportFilters(1) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(2)

            'Table Values -------
            If AppGlobals.Comp_CompanyDateType = fnDateTypeLocal Then
                ' Two date styles are handled: when the company date type matches the constant,
                ' fnDateTypeDateLocReverse formats the raw filter text, otherwise the text is
                ' parsed with CDate and printed as dd-MM-yyyy.
                Lbl_Header3.Text = "Date From : " & fnDateTypeDateLocReverse(ReportFilters(3)) & " To : " & fnDateTypeDateLocReverse(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' The first two columns are always item name and unit, and they match slots 0 and 1 of
            ' the row array. Every later column must be added in the same order that the
            ' row-filling code writes values, because the values are placed by position, not by
            ' header name.
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' Quantity columns by mode: Nett Sale and Sales Only add one, Sales And Sales Return
            ' adds three (sale, return, nett), and Sales Return Only adds one. A mode text outside
            ' these four adds no quantity column.
            If ReportFilters(5) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Sales Only" Then
                MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Sales Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)

            End If

            ' Amount columns follow the quantity columns. Each mode ends with an Avg Price column,
            ' whose footer slot is recomputed after the loop.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
            End If

            ' GST columns. Nett Sale and Sales And Sales Return both show the sale and return GST
            ' separately, because no nett GST figure is computed.
            If ReportFilters(9) = "Y" Then
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Voucher count columns come last. The row-filling code writes them as the final
            ' values, and in the two-column modes it does not advance the index after the second
            ' one.
            If ReportFilters(10) = "Y" Then '***16-Dec-2014***---Nos of Vouchers selected->Y
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)

                End If
            End If

            ' Details view is required for the added columns to be displayed.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called only after all columns exist and the view is set, so it works on the final
            ' column set for this mode and flag combination.
            Call Show_ListView_Columns("SalesOnePartyAllItems", MastList)

            ' Throw holds one row, with 14 slots. The widest layout (Sales And Sales Return with
            ' amounts, GST and voucher counts) fills 13 of them: 2 + 3 + 4 + 2 + 2, so slots 0 to
            ' 12.
            Dim [Throw](13) As String, iDate As ListViewItem, masterBal As String
            ' Picks every master1 row with mastertype 6 that appears as mastercode1 on any tran2
            ' row of vchtype 3 or 9, with no party or date limit at this stage. The unit is the
            ' name of the master1 row whose code equals the item's v1. ReportFilters(6) is pasted
            ' in as both the name expression and the sort key.
            masterBal = "select (" & ReportFilters(6) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit from master1 where mastertype=6 and code in (select mastercode1 from tran2 where vchtype in (3,9)) order by " & ReportFilters(6) & ""

            Dim MastrBalrec As New ADODB.Recordset
            ' This single item list drives the whole report, so one row is added per item at most.
            MastrBalrec = QueryExecutor.RunSqlQueryReturn(masterBal, 1)
            ' Per-item accumulators. They are reset at the top of each pass, so an item with no
            ' matching detail row shows zeros instead of the previous item's figures.
            Dim salevch As Double, srtnvch As Double, saleQty As Double, srtnQty As Double, nettsaleQty As Double, saleamt As Double, srtnamt As Double, nettsaleamt As Double, salegstamt As Double, srtngstamt As Double, j As Integer

            ' Starts at 1, so the bar reaches 100 on the last item.
            i = 1
            While MastrBalrec.EOF = False

                ' Checked before each item. AppGlobals.reportAbort must be False on entry, or the
                ' loop stops before the first item. This method sets it to True on exit.
                If AppGlobals.reportAbort = True Then Exit While
                ' Example: with 50 items, the 25th pass sets the bar to 25 / 50 * 100 = 50.
                PrgressBar.Value = (i / MastrBalrec.RecordCount) * 100
                i = i + 1
                salevch = 0
                srtnvch = 0
                saleQty = 0
                srtnQty = 0
                nettsaleQty = 0
                saleamt = 0
                srtnamt = 0
                nettsaleamt = 0
                salegstamt = 0
                srtngstamt = 0
                ' j is the running column index shared by Throw and Throw_Total_Footer for this
                ' row.
                j = 0
                Dim detail_sqlitestr As String = ""

                ' The outer query is restricted to a single item code, so DISTINCT mastercode1
                ' returns at most one row. All the figures come back as scalar subqueries on that
                ' row.
                detail_sqlitestr = "select DISTINCT mastercode1 "

                ' Sale voucher count: distinct vchcode values of tran2 rows for this item with
                ' vchtype 9 whose tran1 header belongs to the party codes and falls within the
                ' date range. This count has no trantype condition, unlike the sums below.
                detail_sqlitestr = detail_sqlitestr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and "
                detail_sqlitestr = detail_sqlitestr & " vchtype in (9) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ") "

                ' The material center switch only appends the closing parentheses and aliases for
                ' the values Y and N. With Y, the tran2 rows are also limited to mastercode2 in
                ' the center's codes.
                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & "))  as m ) as salevch"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ")  as m ) as salevch"
                End If
                ' Return voucher count: the same shape as the sale count, but with vchtype 3. Its
                ' result lands in the srtnvch alias.
                detail_sqlitestr = detail_sqlitestr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ") and "
                detail_sqlitestr = detail_sqlitestr & " vchtype in (3)  and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ") "

                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as v ) as srtnvch"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as v ) as srtnvch"
                End If

                'Saleqty in cr only
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (9)  and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as saleqty"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as saleqty"
                End If

                ' Return quantity: the same sum of v145 for vchtype 3 rows.
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (3) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ") "

                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as srtnqty"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as srtnqty"
                End If

                'nettsaleQty in cr only
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (9,3) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as nettsaleqty"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as nettsaleqty"
                End If

                'saleamount in cr only
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (9) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as saleamt"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as saleamt"
                End If

                ' Return amount: the sum of v3 for vchtype 3 rows.
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (3) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"

                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as srtnamt"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as srtnamt"
                End If

                'nettsaleamt in cr only
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (9,3) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as nettsaleamt"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as nettsaleamt"
                End If

                'saleGSTamount in cr only
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (9) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as salegstamt"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as salegstamt"
                End If

                ' Return GST: the same three-field sum for vchtype 3.
                detail_sqlitestr = detail_sqlitestr & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ")"
                detail_sqlitestr = detail_sqlitestr & " and  vchtype in (3) and dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ")"

                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as srtngstamt"
                ElseIf ReportFilters(1) = "N" Then
                    detail_sqlitestr = detail_sqlitestr & ") as srtngstamt"
                End If

                ' The outer FROM only needs at least one trantype 1 row of vchtype 9 or 3 for this
                ' item in the date range (and the center, when filtered). It is not limited by
                ' party, so an item sold only to other parties still returns a row whose
                ' party-filtered subqueries are NULL and therefore stay at zero.
                detail_sqlitestr = detail_sqlitestr & " FROM tran2 as t  WHERE t.mastercode1 in (" & MastrBalrec.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (9,3) "
                detail_sqlitestr = detail_sqlitestr & " and t.dated >= " & FuncDateSetColumn(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & FuncDateSetColumn(CDate(ReportFilters(4)), 0, False) & ""

                If ReportFilters(1) = "Y" Then
                    detail_sqlitestr = detail_sqlitestr & " and t.mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")"
                End If

                Dim Detailsalerecord As New ADODB.Recordset
                ' Runs once per item, so the report issues one aggregate query for each item that
                ' has any vchtype 3 or 9 history.
                Detailsalerecord = QueryExecutor.RunSqlQueryReturn(detail_sqlitestr, 1)
                ' No row means no movement in the period; the accumulators keep the zeros set at
                ' the top of the pass.
                If Detailsalerecord.RecordCount > 0 Then
                    While Detailsalerecord.EOF = False

                        ' A NULL from a subquery (no matching rows) leaves the zero from the
                        ' reset, so later arithmetic never sees DBNull.
                        If IsDBNull(Detailsalerecord.Fields("salevch").Value) = False Then salevch = Detailsalerecord.Fields("salevch").Value
                        If IsDBNull(Detailsalerecord.Fields("srtnvch").Value) = False Then srtnvch = Detailsalerecord.Fields("srtnvch").Value

                        If IsDBNull(Detailsalerecord.Fields("saleqty").Value) = False Then
                            ' Quantities are made positive, so they display as counts regardless
                            ' of how the rows store their sign. Example: a stored sum of -12 is
                            ' shown as 12.
                            If Detailsalerecord.Fields("saleqty").Value < 0 Then
                                saleQty = Detailsalerecord.Fields("saleqty").Value * -1
                            Else
                                saleQty = Detailsalerecord.Fields("saleqty").Value
                            End If
                        End If
                        If IsDBNull(Detailsalerecord.Fields("srtnqty").Value) = False Then
                            If Detailsalerecord.Fields("srtnqty").Value < 0 Then
                                srtnQty = Detailsalerecord.Fields("srtnqty").Value * -1
                            Else
                                srtnQty = Detailsalerecord.Fields("srtnqty").Value
                            End If
                        End If

                        If IsDBNull(Detailsalerecord.Fields("nettsaleqty").Value) = False Then
                            If Detailsalerecord.Fields("nettsaleqty").Value < 0 Then
                                nettsaleQty = Detailsalerecord.Fields("nettsaleqty").Value * -1
                            Else
                                nettsaleQty = Detailsalerecord.Fields("nettsaleqty").Value
                            End If
                        End If

                        ' The amount and GST values are copied with their sign unchanged, so a
                        ' negative stored sum shows as negative.
                        If IsDBNull(Detailsalerecord.Fields("saleamt").Value) = False Then saleamt = Detailsalerecord.Fields("saleamt").Value
                        If IsDBNull(Detailsalerecord.Fields("srtnamt").Value) = False Then srtnamt = Detailsalerecord.Fields("srtnamt").Value
                        If IsDBNull(Detailsalerecord.Fields("nettsaleamt").Value) = False Then nettsaleamt = Detailsalerecord.Fields("nettsaleamt").Value
                        If IsDBNull(Detailsalerecord.Fields("salegstamt").Value) = False Then salegstamt = Detailsalerecord.Fields("salegstamt").Value
                        If IsDBNull(Detailsalerecord.Fields("srtngstamt").Value) = False Then srtngstamt = Detailsalerecord.Fields("srtngstamt").Value

                        Detailsalerecord.MoveNext()

                    End While
                End If
                ' The detail recordset is closed for every item, whether or not it had a row.
                Detailsalerecord.Close()

                ' All 14 slots are blanked for each item, so a skipped cell, such as a NULL unit,
                ' shows empty instead of the previous item's text.
                [Throw](0) = ""
                [Throw](1) = ""
                [Throw](2) = ""
                [Throw](3) = ""
                [Throw](4) = ""
                [Throw](5) = ""
                [Throw](6) = ""
                [Throw](7) = ""
                [Throw](8) = ""
                [Throw](9) = ""
                [Throw](10) = ""
                [Throw](11) = ""
                [Throw](12) = ""
                [Throw](13) = ""
                ' With ReportFilters(7) = Y, every item from the item list gets a row, including
                ' all-zero ones. The other branch below adds a row only when the sale or return
                ' quantity is nonzero.
                If ReportFilters(7) = "Y" Then

                    ' The item name from the ReportFilters(6) expression goes into column 0.
                    ' Footer slots 0 and 1 are never written by this method.
                    [Throw](j) = MastrBalrec.Fields("Itemname").Value

                    j = j + 1
                    ' A NULL unit leaves slot 1 blank because of the reset above.
                    If IsDBNull(MastrBalrec.Fields("unit").Value) = False Then [Throw](j) = MastrBalrec.Fields("unit").Value

                    j = j + 1
                    If ReportFilters(5) = "Nett Sale" Then
                        [Throw](j) = FormatValue(nettsaleQty, 2)

                        ' A blank footer slot is seeded with 0 before CDbl, so the first item's
                        ' value can be added. Example: "" becomes 0, and then 0 + 12.5 is stored
                        ' back through FormatValue.
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        ' The footer keeps its running total as a formatted string, which is
                        ' converted back with CDbl on each pass, so FormatValue's output must stay
                        ' parseable by CDbl.
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleQty), 2)

                        j = j + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        [Throw](j) = FormatValue(saleQty, 2)

                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleQty), 2)

                        j = j + 1
                        [Throw](j) = FormatValue(srtnQty, 2)

                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnQty), 2)

                        j = j + 1
                        [Throw](j) = FormatValue(nettsaleQty, 2)

                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleQty), 2)

                        j = j + 1

                    ElseIf ReportFilters(5) = "Sales Only" Then
                        [Throw](j) = FormatValue(saleQty, 2)

                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleQty), 2)
                        j = j + 1
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        [Throw](j) = FormatValue(srtnQty, 2)

                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnQty), 2)
                        j = j + 1

                    End If

                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            ' In Nett Sale mode, amounts are the nett amount followed by the
                            ' average price in the next slot.
                            [Throw](j) = FormatValue(nettsaleamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleamt), 2)

                            j = j + 1
                            'avgprice - saleamt/saleqty
                            If nettsaleQty <> 0 Then
                                [Throw](j) = FormatValue(nettsaleamt / nettsaleQty, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                ' This footer slot adds up per-row averages during the loop. When
                                ' amounts are on, the value is replaced after the loop by total
                                ' amount over total quantity.
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((nettsaleamt / nettsaleQty)), 2)

                                j = j + 1
                            Else
                                ' The zero branch still advances j and seeds the footer slot, so
                                ' later columns stay aligned and the slot is non-blank for the
                                ' check after the loop.
                                [Throw](j) = FormatValue(0, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                j = j + 1
                            End If

                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            ' Sales And Sales Return writes sale, return and nett amount in three
                            ' slots, then the average in the fourth. The average uses the nett
                            ' figures, not the sale figures.
                            [Throw](j) = FormatValue(saleamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleamt), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(srtnamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnamt), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(nettsaleamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleamt), 2)

                            j = j + 1
                            'avgprice - saleamt/saleqty
                            If nettsaleQty <> 0 Then
                                [Throw](j) = FormatValue(nettsaleamt / nettsaleQty, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((nettsaleamt / nettsaleQty)), 2)

                                j = j + 1
                            Else
                                [Throw](j) = FormatValue(0, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                j = j + 1
                            End If

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            ' Sales Only averages the sale amount over the sale quantity, with 0
                            ' written when the sale quantity is zero.
                            [Throw](j) = FormatValue(saleamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleamt), 2)

                            j = j + 1
                            If saleQty <> 0 Then
                                [Throw](j) = FormatValue(saleamt / saleQty, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((saleamt / saleQty)), 2)

                                j = j + 1
                            Else
                                [Throw](j) = FormatValue(0, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                j = j + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ' Sales Return Only averages the return amount over the return
                            ' quantity, with the same zero rule.
                            [Throw](j) = FormatValue(srtnamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnamt), 2)

                            j = j + 1

                            If srtnQty <> 0 Then
                                [Throw](j) = FormatValue(srtnamt / srtnQty, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((srtnamt / srtnQty)), 2)

                                j = j + 1
                            Else
                                [Throw](j) = FormatValue(0, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                j = j + 1
                            End If
                        End If
                    End If


                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            ' The GST slots follow the amount slots, or the quantity slots when
                            ' amounts are off, because j has already moved past whatever was
                            ' written before.
                            [Throw](j) = FormatValue(salegstamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salegstamt), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(srtngstamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtngstamt), 2)

                            j = j + 1

                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            [Throw](j) = FormatValue(salegstamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salegstamt), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(srtngstamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtngstamt), 2)

                            j = j + 1

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            [Throw](j) = FormatValue(salegstamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salegstamt), 2)

                            j = j + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ' Sales Return Only writes only the return GST sum into its single GST
                            ' column.
                            [Throw](j) = FormatValue(srtngstamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtngstamt), 2)

                            j = j + 1
                        End If
                    End If

                    '***16-Dec-2014***---added columns SalesVch and Return Vch-->Starts
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            ' Voucher counts go through the same FormatValue call as the money
                            ' columns, and their footer slots sum the counts across items.
                            [Throw](j) = FormatValue(salevch, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salevch), 2)

                            j = j + 1
                            ' This is the last value in the row, so j is not advanced after it.
                            [Throw](j) = FormatValue(srtnvch, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnvch), 2)

                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            [Throw](j) = FormatValue(salevch, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salevch), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(srtnvch, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnvch), 2)

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            [Throw](j) = FormatValue(salevch, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salevch), 2)

                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ' The single voucher column for Sales Return Only holds the return
                            ' voucher count.
                            [Throw](j) = FormatValue(srtnvch, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnvch), 2)

                        End If
                    End If
                    '***16-Dec-2014***---added columns SalesVch and Return Vch-->Ends

                    iDate = New ListViewItem([Throw])
                    ' The tag packs the filters and item name into one semicolon-separated string
                    ' that starts with OnClickSalesAnalysis. Any code that splits it depends on
                    ' this field order: account, item name, filter 1, filter 2, from date, to
                    ' date, mode, GST flag, filters 12 and 13, amount flag.
                    iDate.Tag = "OnClickSalesAnalysis;" & ReportFilters(0) & ";" & MastrBalrec.Fields("Itemname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(8) & ";"
                    MastList.Items.Add(iDate)

                Else
                    ' Without the show-all flag, an item appears only if its sale or return
                    ' quantity is nonzero. In Nett Sale mode this means a row can show a nett
                    ' quantity of 0 when sales and returns cancel out.
                    If saleQty <> 0 Or srtnQty <> 0 Then

                        ' From here the row is filled exactly as in the show-all branch, so any
                        ' change to the column order has to be made in both branches and in the
                        ' column setup above.
                        [Throw](j) = MastrBalrec.Fields("Itemname").Value

                        j = j + 1
                        If IsDBNull(MastrBalrec.Fields("unit").Value) = False Then [Throw](j) = MastrBalrec.Fields("unit").Value

                        j = j + 1
                        ' The same per-mode quantity layout: one slot for Nett Sale, Sales Only
                        ' and Sales Return Only, and three for Sales And Sales Return.
                        If ReportFilters(5) = "Nett Sale" Then
                            [Throw](j) = FormatValue(nettsaleQty, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleQty), 2)

                            j = j + 1
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            [Throw](j) = FormatValue(saleQty, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleQty), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(srtnQty, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnQty), 2)

                            j = j + 1
                            [Throw](j) = FormatValue(nettsaleQty, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleQty), 2)

                            j = j + 1

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            [Throw](j) = FormatValue(saleQty, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleQty), 2)
                            j = j + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            [Throw](j) = FormatValue(srtnQty, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnQty), 2)
                            j = j + 1

                        End If

                        ' Amount and average slots, following the same zero-quantity rule as the
                        ' show-all branch.
                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                [Throw](j) = FormatValue(nettsaleamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleamt), 2)

                                j = j + 1
                                'avgprice - saleamt/saleqty
                                If nettsaleQty <> 0 Then
                                    [Throw](j) = FormatValue(nettsaleamt / nettsaleQty, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((nettsaleamt / nettsaleQty)), 2)

                                    j = j + 1
                                Else
                                    [Throw](j) = FormatValue(0, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                    j = j + 1
                                End If

                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                [Throw](j) = FormatValue(saleamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleamt), 2)

                                j = j + 1
                                [Throw](j) = FormatValue(srtnamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnamt), 2)

                                j = j + 1
                                [Throw](j) = FormatValue(nettsaleamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(nettsaleamt), 2)

                                j = j + 1
                                'avgprice - saleamt/saleqty
                                If nettsaleQty <> 0 Then
                                    [Throw](j) = FormatValue(nettsaleamt / nettsaleQty, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((nettsaleamt / nettsaleQty)), 2)

                                    j = j + 1
                                Else
                                    [Throw](j) = FormatValue(0, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                    j = j + 1
                                End If

                            ElseIf ReportFilters(5) = "Sales Only" Then
                                [Throw](j) = FormatValue(saleamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(saleamt), 2)

                                j = j + 1
                                ' Sales Only average, with 0 written when the sale quantity is
                                ' zero, which can happen here when only returns exist.
                                If saleQty <> 0 Then
                                    [Throw](j) = FormatValue(saleamt / saleQty, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((saleamt / saleQty)), 2)

                                    j = j + 1
                                Else
                                    [Throw](j) = FormatValue(0, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                    j = j + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                [Throw](j) = FormatValue(srtnamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnamt), 2)

                                j = j + 1

                                ' Sales Return Only average, with 0 written when the return
                                ' quantity is zero.
                                If srtnQty <> 0 Then
                                    [Throw](j) = FormatValue(srtnamt / srtnQty, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl((srtnamt / srtnQty)), 2)

                                    j = j + 1
                                Else
                                    [Throw](j) = FormatValue(0, 2)

                                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                    Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + 0, 2)

                                    j = j + 1
                                End If
                            End If
                        End If


                        ' GST slots, the same as in the show-all branch.
                        If ReportFilters(9) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                [Throw](j) = FormatValue(salegstamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salegstamt), 2)

                                j = j + 1
                                [Throw](j) = FormatValue(srtngstamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtngstamt), 2)

                                j = j + 1

                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                [Throw](j) = FormatValue(salegstamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salegstamt), 2)

                                j = j + 1
                                [Throw](j) = FormatValue(srtngstamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtngstamt), 2)

                                j = j + 1

                            ElseIf ReportFilters(5) = "Sales Only" Then
                                [Throw](j) = FormatValue(salegstamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salegstamt), 2)

                                j = j + 1
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                [Throw](j) = FormatValue(srtngstamt, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtngstamt), 2)

                                j = j + 1
                            End If
                        End If

                        '***16-Dec-2014***---added columns SalesVch and Return Vch-->Starts
                        If ReportFilters(10) = "Y" Then
                            ' Voucher count slots, the same as in the show-all branch, with no
                            ' index advance after the last one.
                            If ReportFilters(5) = "Nett Sale" Then
                                [Throw](j) = FormatValue(salevch, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salevch), 2)

                                j = j + 1
                                [Throw](j) = FormatValue(srtnvch, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnvch), 2)

                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                [Throw](j) = FormatValue(salevch, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salevch), 2)

                                j = j + 1
                                [Throw](j) = FormatValue(srtnvch, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnvch), 2)

                            ElseIf ReportFilters(5) = "Sales Only" Then
                                [Throw](j) = FormatValue(salevch, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(salevch), 2)

                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                [Throw](j) = FormatValue(srtnvch, 2)

                                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                                Throw_Total_Footer(j) = FormatValue(CDbl(Throw_Total_Footer(j)) + CDbl(srtnvch), 2)

                            End If
                        End If
                        '***16-Dec-2014***---added columns SalesVch and Return Vch-->Ends
                        iDate = New ListViewItem([Throw])
                        ' Same tag layout as the show-all branch, so row clicks carry the same
                        ' fields whichever branch added the row.
                        iDate.Tag = "OnClickSalesAnalysis;" & ReportFilters(0) & ";" & MastrBalrec.Fields("Itemname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(9) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(8) & ";"
                        MastList.Items.Add(iDate)
                    End If
                End If
                ' Advanced even when the item was skipped, so the loop always progresses through
                ' the item list.
                MastrBalrec.MoveNext()
            End While
            ' Reached after the last item or after an abort exit; rows already added stay in the
            ' list.
            MastrBalrec.Close()

            ' The footer average is rebuilt from the totals instead of keeping the sum of per-row
            ' averages. For every mode except Sales And Sales Return, amount is in slot 3, average
            ' in slot 4 and quantity in slot 2.
            If ReportFilters(8) = "Y" Then
                Dim avgCol As Integer = 4, qtyCol As Integer = 2
                If ReportFilters(5) = "Sales And Sales Return" Then
                    ' For Sales And Sales Return, the nett quantity is in slot 4, the nett amount
                    ' in slot 7 and the average in slot 8. The amount is always read from the slot
                    ' just before the average.
                    avgCol = 8
                    qtyCol = 4
                End If
                ' The average slot is blank only if no row was added, in which case the footer
                ' stays blank.
                If Len(Trim(Throw_Total_Footer(avgCol))) > 0 Then
                    If CDbl(Throw_Total_Footer(qtyCol)) <> 0 Then
                        ' Example: a nett amount total of 1500 over a nett quantity total of 12
                        ' gives 125. A zero quantity total writes 0 instead of dividing.
                        Throw_Total_Footer(avgCol) = FormatValue(CDbl(Throw_Total_Footer(avgCol - 1)) / CDbl(Throw_Total_Footer(qtyCol)), 2)
                    Else
                        Throw_Total_Footer(avgCol) = FormatValue(0, 2)
                    End If
                End If
            End If
        End If
        ' Runs on both the refresh and the rebuild path. It leaves reportAbort set to True, so the
        ' next build needs it cleared first, and it hides the bar.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form repaint the hidden bar and the finished list before control returns.
        Application.DoEvents()
    End Sub
#End Region


End Class
