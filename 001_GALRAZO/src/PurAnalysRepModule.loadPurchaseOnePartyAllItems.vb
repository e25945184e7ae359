' Builds a purchase analysis for one party in a ListView, with one row per stock item. It first
' sets the header labels, then adds the columns chosen by the positional ReportFilters flags. It
' then reads every item of master type 6 that appears on a voucher of type 2 or 10, and runs one
' aggregate query per item for the chosen party, date range and optional material center. Each
' item's figures go into a Footer array in the same order the columns were added, while the
' caller's Throw_Total_Footer accumulates per-column totals. AppGlobals.reportAbort can stop the
' loop between items, and ReportReload with RefreshReport guards against a repeat load.
Partial Public Class PurAnalysRepModule
    ''' <summary>
    ''' All parameters are ByRef, but only ReportReload and Throw_Total_Footer are changed in ways
    ''' the caller sees as new values. Throw_Total_Footer is indexed by column position and must
    ''' have an element for every numeric column. When every option is on and the mode is "Purchase
    ''' And Purchase Return", there are 17 columns, so indices up to 16 are used. ReportFilters
    ''' positions used here are 0 party name, 1 material-center flag, 2 material-center name, 3 and
    ''' 4 from and to dates, 5 the mode text, 6 an item-name SQL expression, 7 show-all flag, 8
    ''' amounts, 9 tax, 10 voucher counts, 12 alternate quantity and 13 sub quantity.
    ''' </summary>
    Public Sub loadPurchaseOnePartyAllItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the current item in MasterRs, used only to drive the progress bar.
        Dim rsMaster As Long

        ' A call made while the refresh box is ticked and a load has already run does no work. It
        ' sets both globals to True, hides the progress bar, pumps pending messages and returns,
        ' so the list keeps its current contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marks that a load has started, so a later call with RefreshReport ticked takes the early
        ' exit above.
        ReportReload = True

        LableHading.Text = "One Party - All Items Purchase Analysis"
        ' Items and columns are both cleared because the column set depends on the filters and can
        ' differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' FillHeaderFooter runs before the specific header texts, so the assignments after it
        ' decide what Header2, Header3 and Header4 show for this report.
        FillHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Account Name  : " & ReportFilters.Item(0)

        ' Header4 is assigned only when a material center is selected ("Y"); otherwise it keeps
        ' whatever FillHeaderFooter or an earlier run left in it.
        If ReportFilters.Item(1) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters.Item(2)

        End If


        ' With the financial company date type the dates go through FormatedDate; any other type
        ' uses a fixed day-month-year pattern, for example 01-04-2023.
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_Financial Then
            Lbl_Header3.Text = "From : " & FormatedDate(CDate(ReportFilters.Item(3))) & " To : " & FormatedDate(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If

        ' Column order here must match the order in which Footer is filled further down: item,
        ' unit, alternate pair, sub pair, quantities, amounts with average price, tax, voucher
        ' counts. Adding, removing or reordering a column here without the same change in both
        ' fill branches shifts every later value and running total into the wrong column.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        If ReportFilters.Item(12) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(13) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
        End If
        ' Item(5) must match one of the four mode strings exactly. Any other text adds no
        ' quantity, amount, tax or count columns, and the fill code below writes nothing for those
        ' groups either, so the two stay in step.
        If ReportFilters.Item(5) = "Nett Purchase" Then
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(5) = "Purchase Only" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' With amounts on, every mode ends its amount group with an Avg Price column. "Purchase
        ' And Purchase Return" therefore adds four columns and the other modes add two.
        If ReportFilters.Item(8) = "Y" Then
            If ReportFilters.Item(5) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
            
        End If

        ' The VAT branch differs from the GST branch only in the header text. The figures placed
        ' under these columns always come from the gstsummary table, whatever Comp_GSTType holds.
        If ReportFilters.Item(9) = "Y" Then
            If AppGlobals.Comp_GSTType = "VAT" Then
                If ReportFilters.Item(5) = "Nett Purchase" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            Else
                ' "Nett Purchase" shows the purchase and return tax side by side rather than a
                ' single nett tax figure, the same as the combined mode.
                If ReportFilters.Item(5) = "Nett Purchase" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            End If
        End If

        ' Voucher-count columns are narrower (60) than the other numeric columns, and their values
        ' are filled last, so they are always the rightmost columns.
        If ReportFilters.Item(10) = "Y" Then
            If ReportFilters.Item(5) = "Nett Purchase" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            End If
        End If

        ' Sort types and the saved column order are applied only after every column exists, so
        ' they cover the full column set for this filter combination; "PurchaseOnePartyAllItems"
        ' is the key passed for this report.
        SetColumnSortType(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        SetListViewOrder("PurchaseOnePartyAllItems", MastList)
        ' Footer holds one row's cell texts and is reused for every item. ReDim 20 gives indices 0
        ' to 20, which is more than the 17 columns the widest layout needs.
        Dim Footer() As String
        ReDim Footer(20)
        ' Painting is suspended while rows are added. Both the abort exit inside the loop and the
        ' normal end call EndUpdate, so the list is redrawn either way.
        MastList.BeginUpdate()
        Dim MyItem As ListViewItem
        ' Item(6) is inserted as raw SQL, both as the Itemname expression and as the ORDER BY, so
        ' it must be a valid column expression on master1. Unit names are looked up from the code
        ' in v1, and the alternate and sub columns read v4 and v8 directly as well as through the
        ' name lookup.
        Dim SqlQuery As String = "select (" & ReportFilters.Item(6) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit,"
        SqlQuery = SqlQuery & " v4 as altqty, (select m.name from master1 as m where m.code=master1.v4) as altunit,"
        SqlQuery = SqlQuery & " v8 as subqty, (select m.name from master1 as m where m.code=master1.v8) as subunit"
        ' Only master type 6 records whose code appears on some tran2 line with voucher type 2 or
        ' 10 are listed. This check ignores party and dates; those filters are applied per item in
        ' sql1.
        SqlQuery = SqlQuery & " from master1 where mastertype=6 and code in (select mastercode1 from tran2 where vchtype in (2,10)) order by " & ReportFilters.Item(6) & ""
        Dim MasterRs As New ADODB.Recordset
        ' MasterRs drives the outer loop; each of its rows becomes at most one list row.
        MasterRs = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
        rsMaster = 1
        Do While Not MasterRs.EOF
            ' The abort flag is checked before each item. The method sets it to True on every exit
            ' path except this one and never clears it, so it must be False when the method is
            ' called or no rows are loaded.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Progress is the share of items started so far. With 50 items the first shows
            ' 1/50*100 = 2 and the tenth shows 20. rsMaster is advanced right after, so the last
            ' item reaches 100.
            PrgressBar.Value = rsMaster / MasterRs.RecordCount * 100 : rsMaster = rsMaster + 1
            ' All figures are reset for each item, so an item with no matching lines for this
            ' party keeps zeros and does not inherit the previous item's values.
            Dim mPurchase As Double = 0 : Dim mPurchaseReturn As Double = 0 : Dim mPurchaseQty As Double = 0 : Dim mPurchaseRetQty As Double = 0 : Dim mNettPurQty As Double = 0
            Dim mPurchaseAmt As Double = 0 : Dim mPurchaseRetAmt As Double = 0 : Dim mNettPurAmt As Double = 0 : Dim mGSTAmt As Double = 0 : Dim mGSTretAmt As Double = 0
            ' Next free position in Footer and Throw_Total_Footer for this row. It advances once
            ' per written cell, so it always equals the column index of the value being written.
            Dim tmpColIndex As Integer = 0

            ' sql1 returns at most one row per item. It carries nine scalar subqueries: purchase
            ' and return voucher counts, purchase, return and nett quantity, the same three for
            ' amount, then purchase and return tax. Each subquery repeats the party, voucher type
            ' and date filters on its own.
            Dim sql1 As String = ""
            sql1 = "select DISTINCT mastercode1 "
            ' The count uses an inner SELECT DISTINCT vchcode, so a voucher with several lines for
            ' the same item is counted once.
            sql1 = sql1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode "
            sql1 = sql1 & " FROM tran2 "
            ' The party name is turned into a code by MasterName2Code and matched against
            ' tran1.v1. The same lookup is repeated in every subquery. Dates compare tran1.dated
            ' inclusively at both ends, so a voucher dated exactly on the "To" date is included.
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (2) "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            ' This parenthesis closes the tran1 subquery, so the material-center condition added
            ' next filters tran2.mastercode2 (the item line), not the voucher header.
            sql1 = sql1 & " ) "
            ' Item(1) must be exactly "Y" or "N"; only these two branches append the closing
            ' parentheses and the column alias that complete the subquery text.
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as m ) as salevch"
            End If
            ' Same as the purchase count above, but for voucher type 10 (returns), aliased
            ' srtnvch.
            sql1 = sql1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode "
            sql1 = sql1 & " FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (10)  "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " ) "
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as v ) as srtnvch"
            End If
            ' Quantity is the sum of v145 on item lines (trantype=1) of purchase vouchers. The
            ' sign is kept in SQL and made positive later when the value is read.
            sql1 = sql1 & ",(select sum(v145) FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and trantype=1 and vchtype=2 " _
                & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (2)  "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as saleqty"
            End If
            sql1 = sql1 & ",(select sum(v145) FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and trantype=1 and vchtype=10" _
                & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (10) "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " ) "
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as srtnqty"
            End If
            ' The nett quantity sums v145 over both voucher types in one expression, so purchase
            ' and return lines with opposite signs offset each other. For example, 100 on
            ' purchases plus -30 on returns gives 70.
            sql1 = sql1 & ",(select sum(v145) FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and trantype=1" _
                & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (2,10) "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as nettsaleqty"
            End If

            ' Amounts sum v3 with the same filters as the quantities. Unlike the quantities, their
            ' sign is not changed when they are read.
            sql1 = sql1 & ",(select sum(v3) FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and trantype=1 and vchtype=2" _
                & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (2) "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as saleamt"
            End If
            sql1 = sql1 & ",(select sum(v3) FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and trantype=1 and vchtype=10" _
                & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (10)"
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as srtnamt"
            End If
            sql1 = sql1 & ",(select sum(v3) FROM tran2 "
            sql1 = sql1 & " WHERE mastercode1 in (" & MasterRs.Fields("code").Value & ") and trantype=1" _
                & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (2,10) "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as nettsaleamt"
            End If
            ' Tax is the sum of the IGST, CGST and SGST amounts in gstsummary, matched on itemcode
            ' instead of mastercode1. The material-center condition appended below applies to
            ' gstsummary.mastercode2.
            sql1 = sql1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary "
            sql1 = sql1 & " WHERE itemcode in (" & MasterRs.Fields("code").Value & ") " _
                & " and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (2)"
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as salegstamt"
            End If
            sql1 = sql1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary "
            sql1 = sql1 & " WHERE itemcode in (" & MasterRs.Fields("code").Value & ") " _
                & " and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") and "
            sql1 = sql1 & " vchtype in (10) "
            sql1 = sql1 & " and dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            sql1 = sql1 & " )"
            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters.Item(1) = "N" Then
                sql1 = sql1 & ") as srtngstamt"
            End If
            ' The outer FROM only decides whether a row exists: it needs at least one item line of
            ' type 2 or 10 in the date range (and material center), for any party. DISTINCT over a
            ' single item code yields at most one row. When it yields none, all figures stay zero.
            sql1 = sql1 & " FROM tran2 as t "
            sql1 = sql1 & " WHERE t.mastercode1 in (" & MasterRs.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10)  "
            sql1 = sql1 & " and t.dated >= " & StringToSqlDate(CDate(ReportFilters.Item(3)), 0, False)
            sql1 = sql1 & "  and t.dated <= " & StringToSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""

            If ReportFilters.Item(1) = "Y" Then
                sql1 = sql1 & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & ")"
            End If

            Dim PurRs As New ADODB.Recordset
            PurRs = QueryExecutor.RunSqlQueryReturn(sql1, 1)
            ' At most one row is read. Each field is copied only when not NULL, because SUM and
            ' subqueries return NULL when nothing matches; the zero from the reset above is then
            ' kept.
            Do While Not PurRs.EOF
                If IsDBNull(PurRs.Fields("salevch").Value) = False Then mPurchase = PurRs.Fields("salevch").Value
                If IsDBNull(PurRs.Fields("srtnvch").Value) = False Then mPurchaseReturn = PurRs.Fields("srtnvch").Value

                ' In this single-line form the Else belongs to the inner If. A non-null negative
                ' sum is negated and any other non-null sum is copied, so quantities always
                ' display as positive; -12.5 becomes 12.5.
                If IsDBNull(PurRs.Fields("saleqty").Value) = False Then If PurRs.Fields("saleqty").Value < 0 Then mPurchaseQty = PurRs.Fields("saleqty").Value * (-1) Else mPurchaseQty = PurRs.Fields("saleqty").Value
                If IsDBNull(PurRs.Fields("srtnqty").Value) = False Then If PurRs.Fields("srtnqty").Value < 0 Then mPurchaseRetQty = PurRs.Fields("srtnqty").Value * (-1) Else mPurchaseRetQty = PurRs.Fields("srtnqty").Value
                If IsDBNull(PurRs.Fields("nettsaleqty").Value) = False Then If PurRs.Fields("nettsaleqty").Value < 0 Then mNettPurQty = PurRs.Fields("nettsaleqty").Value * (-1) Else mNettPurQty = PurRs.Fields("nettsaleqty").Value

                ' Amounts and tax keep the sign stored in the data. A negative nett amount
                ' therefore shows as negative, while its nett quantity is shown positive.
                If IsDBNull(PurRs.Fields("saleamt").Value) = False Then mPurchaseAmt = PurRs.Fields("saleamt").Value
                If IsDBNull(PurRs.Fields("srtnamt").Value) = False Then mPurchaseRetAmt = PurRs.Fields("srtnamt").Value
                If IsDBNull(PurRs.Fields("nettsaleamt").Value) = False Then mNettPurAmt = PurRs.Fields("nettsaleamt").Value

                If IsDBNull(PurRs.Fields("salegstamt").Value) = False Then mGSTAmt = PurRs.Fields("salegstamt").Value
                If IsDBNull(PurRs.Fields("srtngstamt").Value) = False Then mGSTretAmt = PurRs.Fields("srtngstamt").Value

                PurRs.MoveNext()
            Loop
            ' Entries 0 to 15 are blanked for each item. Index 16 is used only in the widest
            ' layout, and there it is written on every filled row.
            Footer(0) = ""
            Footer(1) = ""
            Footer(2) = ""
            Footer(3) = ""
            Footer(4) = ""
            Footer(5) = ""
            Footer(6) = ""
            Footer(7) = ""
            Footer(8) = ""
            Footer(9) = ""
            Footer(10) = ""
            Footer(11) = ""
            Footer(12) = ""
            Footer(13) = ""
            Footer(14) = ""
            Footer(15) = ""

            ' With Item(7) = "Y", every listed item gets a row, even when it has no purchases or
            ' returns for this party in the period.
            If ReportFilters.Item(7) = "Y" Then
                ' The name and unit cells come straight from MasterRs and add nothing to the
                ' totals; only numeric columns accumulate into Throw_Total_Footer.
                Footer(tmpColIndex) = MasterRs.Fields("Itemname").Value : tmpColIndex = tmpColIndex + 1
                Footer(tmpColIndex) = MasterRs.Fields("unit").Value : tmpColIndex = tmpColIndex + 1
                If ReportFilters.Item(12) = "Y" Then
                    Footer(tmpColIndex) = MasterRs.Fields("altqty").Value : tmpColIndex = tmpColIndex + 1
                    Footer(tmpColIndex) = MasterRs.Fields("altunit").Value : tmpColIndex = tmpColIndex + 1
                End If
                If ReportFilters.Item(13) = "Y" Then
                    Footer(tmpColIndex) = MasterRs.Fields("subqty").Value : tmpColIndex = tmpColIndex + 1
                    Footer(tmpColIndex) = MasterRs.Fields("subunit").Value : tmpColIndex = tmpColIndex + 1
                End If
                'PURCHASE QTY
                If ReportFilters.Item(5) = "Nett Purchase" Then
                    ' Each numeric cell writes the row value, sets a blank running total to 0,
                    ' then adds the row value to it and stores it back as formatted text. With two
                    ' decimals, a total of "125.50" plus 30 gives "155.50". The total is parsed
                    ' again with CDbl on the next row, so it must stay numeric text.
                    Footer(tmpColIndex) = FormatDecimalValue(mNettPurQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                    Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                    Footer(tmpColIndex) = FormatDecimalValue(mPurchaseQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                    Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                    Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                    Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                    Footer(tmpColIndex) = FormatDecimalValue(mNettPurQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                    Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                    Footer(tmpColIndex) = FormatDecimalValue(mPurchaseQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                    Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                    Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                    Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                End If

                If ReportFilters.Item(8) = "Y" Then
                    If ReportFilters.Item(5) = "Nett Purchase" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mNettPurAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        ' Average price is amount divided by quantity, and 0 when the quantity is
                        ' 0 so the division is never done. 1500 over 12 gives 125. The running
                        ' total for this column adds each row's average, so rows of 125 and 80
                        ' total 205.
                        If mNettPurQty <> 0 Then
                            Footer(tmpColIndex) = FormatDecimalValue((mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Else
                            Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        End If
                    ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mNettPurAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        If mNettPurQty <> 0 Then
                            Footer(tmpColIndex) = FormatDecimalValue((mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Else
                            Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        End If
                    ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        If mPurchaseQty <> 0 Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseAmt / mPurchaseQty, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseAmt / mPurchaseQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Else
                            Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        End If
                    ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                        ' Return-only mode divides the return amount by the positive return
                        ' quantity. A negative stored return amount therefore gives a negative
                        ' average.
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        If mPurchaseRetQty <> 0 Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetAmt / mPurchaseRetQty, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetAmt / mPurchaseRetQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Else
                            Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        End If
                    End If
                End If
                ' Tax cells follow the same mode split as the tax headers: both columns for nett
                ' and combined modes, and one column otherwise.
                If ReportFilters.Item(9) = "Y" Then
                    If ReportFilters.Item(5) = "Nett Purchase" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mGSTretAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTretAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                    ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mGSTretAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTretAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                    ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                    ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mGSTretAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTretAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                    End If
                End If
                ' Voucher counts go through the currency decimal setting, so 3 vouchers show as
                ' 3.00 with two decimal places, and their totals accumulate the same way.
                If ReportFilters.Item(10) = "Y" Then
                    If ReportFilters.Item(5) = "Nett Purchase" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchase, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchase), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseReturn, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        ' The index is not advanced after the last voucher-count cell because
                        ' nothing is written after it in this row.
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseReturn), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchase, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchase), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseReturn, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseReturn), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchase, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchase), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseReturn, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseReturn), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                End If
                ' Called with the row texts and the item code (converted with CLng) before the
                ' ListViewItem is built from the same Footer array.
                FillListViewRow(MastList, Footer, 0, 1, 1, 1, CLng(MasterRs.Fields("code").Value))
                ' The item is built from the whole Footer array, so entries beyond the column
                ' count become subitems too but have no column to appear under.
                MyItem = New ListViewItem(CType(Footer, String()))
                ' The tag packs the click handler name, party, item name and filters 1, 2, 3, 4,
                ' 5, 9, 12, 13 and 8, separated by semicolons and ending with one. The order is
                ' fixed, so anything that reads it depends on these positions.
                MyItem.Tag = "OnClickPurchaseAnalysis;" & ReportFilters.Item(0) & ";" & MasterRs.Fields("Itemname").Value & ";" _
                    & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) _
                        & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(8) & ";"
                MastList.Items.Add(MyItem)
            Else
                ' Parsed as (mPurchaseQty = 0) = False, so this reads "purchase quantity is
                ' non-zero or return quantity is non-zero". Items with only amounts or tax and no
                ' quantity are left out in this mode.
                If mPurchaseQty = 0 = False Or mPurchaseRetQty = 0 = False Then
                    ' The rest of this branch repeats the show-all fill step for step. Any change
                    ' to column order, formatting or totals has to be made in both branches, or
                    ' hidden and shown rows will disagree.
                    Footer(tmpColIndex) = MasterRs.Fields("Itemname").Value : tmpColIndex = tmpColIndex + 1
                    Footer(tmpColIndex) = MasterRs.Fields("unit").Value : tmpColIndex = tmpColIndex + 1
                    If ReportFilters.Item(12) = "Y" Then
                        Footer(tmpColIndex) = MasterRs.Fields("altqty").Value : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = MasterRs.Fields("altunit").Value : tmpColIndex = tmpColIndex + 1
                    End If
                    If ReportFilters.Item(13) = "Y" Then
                        Footer(tmpColIndex) = MasterRs.Fields("subqty").Value : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = MasterRs.Fields("subunit").Value : tmpColIndex = tmpColIndex + 1
                    End If
                    'PURCHASE QTY
                    If ReportFilters.Item(5) = "Nett Purchase" Then
                        ' The same pattern as the show-all branch: the row value, a 0 seed for a
                        ' blank total, then the running sum. Totals here include only the rows
                        ' that pass the non-zero test above.
                        Footer(tmpColIndex) = FormatDecimalValue(mNettPurQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                    ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                        Footer(tmpColIndex) = FormatDecimalValue(mNettPurQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                    ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                    ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                        Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetQty, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                        Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetQty), InventorySettings.QtyDecimal) : tmpColIndex = tmpColIndex + 1
                    End If
                    If ReportFilters.Item(8) = "Y" Then
                        If ReportFilters.Item(5) = "Nett Purchase" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mNettPurAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            ' The same zero-quantity guard as above; the average is 0 instead of a
                            ' division when the quantity is 0.
                            If mNettPurQty <> 0 Then
                                Footer(tmpColIndex) = FormatDecimalValue((mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Else
                                Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            End If
                        ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Footer(tmpColIndex) = FormatDecimalValue(mNettPurAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            If mNettPurQty <> 0 Then
                                Footer(tmpColIndex) = FormatDecimalValue((mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mNettPurAmt / mNettPurQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Else
                                Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            End If
                        ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            If mPurchaseQty <> 0 Then
                                Footer(tmpColIndex) = FormatDecimalValue(mPurchaseAmt / mPurchaseQty, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseAmt / mPurchaseQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Else
                                Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            End If
                        ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            If mPurchaseRetQty <> 0 Then
                                Footer(tmpColIndex) = FormatDecimalValue(mPurchaseRetAmt / mPurchaseRetQty, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseRetAmt / mPurchaseRetQty), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Else
                                Footer(tmpColIndex) = FormatDecimalValue(0, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                                Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            End If
                        End If
                    End If
                    ' The tax cells for the filtered rows use the same mode split as the headers.
                    If ReportFilters.Item(9) = "Y" Then
                        If ReportFilters.Item(5) = "Nett Purchase" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Footer(tmpColIndex) = FormatDecimalValue(mGSTretAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTretAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Footer(tmpColIndex) = FormatDecimalValue(mGSTretAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTretAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mGSTretAmt, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mGSTretAmt), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                        End If
                    End If
                    ' The voucher counts for the filtered rows, again last in the row with no
                    ' index advance after the final cell.
                    If ReportFilters.Item(10) = "Y" Then
                        If ReportFilters.Item(5) = "Nett Purchase" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchase, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchase), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseReturn, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseReturn), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf ReportFilters.Item(5) = "Purchase And Purchase Return" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchase, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchase), DefaultInfoSettings.CurrencyDecimalPlace) : tmpColIndex = tmpColIndex + 1
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseReturn, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseReturn), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf ReportFilters.Item(5) = "Purchase Only" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchase, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchase), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf ReportFilters.Item(5) = "Purchase Return Only" Then
                            Footer(tmpColIndex) = FormatDecimalValue(mPurchaseReturn, DefaultInfoSettings.CurrencyDecimalPlace) : If Len(Trim(Throw_Total_Footer(tmpColIndex))) = 0 Then Throw_Total_Footer(tmpColIndex) = 0
                            Throw_Total_Footer(tmpColIndex) = FormatDecimalValue(CDbl(Throw_Total_Footer(tmpColIndex)) + CDbl(mPurchaseReturn), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    End If
                    ' The filtered row is built and tagged exactly like a show-all row, so a click
                    ' behaves the same whichever filter produced it.
                    FillListViewRow(MastList, Footer, 0, 1, 1, 1, CLng(MasterRs.Fields("code").Value))
                    MyItem = New ListViewItem(CType(Footer, String()))
                    MyItem.Tag = "OnClickPurchaseAnalysis;" & ReportFilters.Item(0) & ";" & MasterRs.Fields("Itemname").Value & ";" _
                        & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) _
                            & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(12) & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(8) & ";"
                    MastList.Items.Add(MyItem)
                End If
            End If
            ' Advancing here, outside both branches, means skipped items still move the loop and
            ' the progress count forward.
            MasterRs.MoveNext()
        Loop
        ' Normal completion: the list is repainted once with all rows added.
        MastList.EndUpdate()
        ' Both globals are left True after a completed run. A following call therefore needs
        ' reportAbort set back to False before its loop can add rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the hidden progress bar and the repainted list show at once before control returns
        ' to the caller.
        Application.DoEvents()
    End Sub

End Class
