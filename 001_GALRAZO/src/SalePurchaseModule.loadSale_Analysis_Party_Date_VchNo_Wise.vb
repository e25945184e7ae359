' Builds a party-group sales analysis in a ListView, with at most one row per group. Each row sums
' the sales and sales-return quantities, amounts and voucher counts of the parties under that
' group, within a date or voucher-number range. The loader first sets up columns and header labels
' from the positional ReportFilters list. It then queries the groups, and for each group queries
' its parties and runs one aggregate SQL statement per party. Party figures are summed into group
' totals and formatted into a row whose cell positions must match the columns added earlier; the
' same figures are added to Throw_Total_Footer at those positions, while shared AppGlobals flags
' govern reload and abort across calls.
Partial Public Class SalePurchaseModule
    ''' <summary>
    ''' Filter positions used: 0 is the account scope (ONE, GROUP, ALL, SELECTED, CATEGORY), with 1
    ''' and 2 as its group and name; 3 is the item scope, with 4 and 5; 6 is the MC scope, with 7
    ''' and 8; 9 is "Date-Wise" or else a voucher range, with 11 and 13 as dates and 10 and 12 as
    ''' voucher numbers; 15, 17 and 18 set to "Y" show the unit, quantity and voucher-count columns;
    ''' 19 is the report mode. Positions 14 and 16 only pass through into each row's Tag.
    ''' </summary>
    Public Sub loadSale_Analysis_Party_Date_VchNo_Wise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcounter As Long
        '9 SALES
        '3 SALES RETURN
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Reached only when the refresh box is checked and ReportReload is already True:
            ' nothing is loaded, both shared flags are raised, the bar is hidden and pending
            ' window messages run before returning.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks that a load has run, so a later call with the refresh box checked takes the
            ' early-return path instead of rebuilding.
            ReportReload = True
        End If

        LableHading.Text = "Party Group Wise Sales (Date Range)"
        ' Rows and columns are both cleared because the column set built below depends on filters
        ' 15, 17, 18 and 19 and can differ between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' ClearHeading is given every header and footer label and the footer array before anything
        ' below writes to them; the footer sums further down treat a blank slot as zero.
        Call UnitModule.ClearHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Col_NO is the next cell index while a row is filled; it only ever holds whole numbers
        ' used as array indexes.
        Dim Col_NO As Double = 0
        ' Party_No keeps the account-group list from FillGroupString and is used only in the GROUP
        ' account condition of each per-party query.
        Dim Party_No As String = ""
        Dim item_str As String
        If ReportFilters(0) = "GROUP" Then
            Party_No = FillGroupString(ReportFilters(1), False)
        End If

        ' Columns are added in the same order the row cells are filled later: group name, optional
        ' unit, then the mode's quantity, amount and voucher columns. For "Sales Only" with 15, 17
        ' and 18 all "Y", the indexes are 0 name, 1 unit, 2 Sale Qty, 3 Sale Amt, 4 No. of vch.
        MastList.Columns.Add("Party Group Name", 140, HorizontalAlignment.Left)
        If ReportFilters(15) = "Y" Then
            MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left)
        End If
        If ReportFilters(19) = "Sales Only" Then
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If

        ElseIf ReportFilters(19) = "Sales Return Only" Then
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If

        ElseIf ReportFilters(19) = "Net Sale" Then
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If

        ElseIf ReportFilters(19) = "Sales And Sales Return" Then
            ' The combined mode adds no voucher column inside this branch; both of its voucher
            ' columns come from the separate check after this block.
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
        End If

        ' For the combined mode with 15 and 17 also "Y", these become columns 8 and 9, after the
        ' name, unit, three quantities and three amounts. That matches where the row fill writes
        ' the two counts.
        If ReportFilters(18) = "Y" And ReportFilters(19) = "Sales And Sales Return" Then
            MastList.Columns.Add("No. of vch(sale)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("No. of vch(sale Return)", 100, HorizontalAlignment.Right)
        End If


        Call UnitModule.body_from_south(MastList)

        ' Lbl_Header2 describes the account scope, Lbl_Header4 the item scope, Lbl_Header3 the MC
        ' scope and Lbl_Header5 the range; a scope value matching no branch writes nothing to its
        ' label.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)

        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)

        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "

        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)

        End If

        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(5)
        End If

        ' The MC scope has no CATEGORY branch, so that value writes no header here and adds no MC
        ' condition to the query further down.
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If

        ' Dates follow the company date setting: FormatEnglishDate when it is ENGLISH, otherwise
        ' dd-MM-yyyy. Filters 11 and 13 must convert with CDate or this line throws.
        If ReportFilters(9) = "Date-Wise" Then
            If AppGlobals.Comp_CompanyDateType = ENGLISH Then
                Lbl_Header5.Text = "Date From : " & FormatEnglishDate(CDate(ReportFilters(11))) & " To : " & FormatEnglishDate(CDate(ReportFilters(13)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
            End If
        Else
            If AppGlobals.Comp_CompanyDateType = ENGLISH Then
                ' Voucher-number ranges print the same text under either date setting.
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters(10), "") & " To : " & Format(ReportFilters(12), "")
            Else
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters(10), "") & " To : " & Format(ReportFilters(12), "")
            End If
        End If

        Dim SqlQuery As String
        Dim rsQuery As ADODB.Recordset
        Dim tmpQuery As String

        ' item_str holds the item condition for the chosen item scope; it is joined into each
        ' quantity and amount subquery so those sums cover only matching items. The voucher-count
        ' subqueries do not use it.
        If ReportFilters(3) = "ONE" Then
            ' Single quotes are doubled so a name containing an apostrophe stays inside the SQL
            ' literal; the item matches on either its name or its alias.
            item_str = " mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "') ) "
        ElseIf ReportFilters(3) = "GROUP" Then
            Dim group_str As String = FillItemGroupString(ReportFilters(4))
            ' -1 is placed as the final element of the IN list, after the text returned by
            ' FillItemGroupString.
            item_str = "   mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & group_str & "-1))  "
        ElseIf ReportFilters(3) = "SELECTED" Then
            ' AppGlobals.TempSelectedItem is spliced straight into the IN list, so it must already
            ' be a comma-separated list of codes.
            item_str = "   mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            ' The category name is turned into a code by MasterData.MasterName2Code before the
            ' condition is built.
            item_str = "    mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ")"

        ElseIf ReportFilters(3) = "ALL" Then
            item_str = "  mastercode1 in (select code from master1 where mastertype=6)"
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Widths are applied under this report's key once every column exists, and before the list
        ' is filled.
        Call SetAnalysisColumnWidth("SalesPartyWiseStandardDateVoucherWise", MastList)
        ' Total_Col holds one row's cell text; its 21 slots exceed the widest layout, which uses
        ' indexes 0 to 9.
        Dim Total_Col(20) As String
        MastList.View = View.Details
        ' BeginUpdate suspends repainting until EndUpdate at the end, which is also reached when
        ' the abort flag breaks the loop.
        MastList.BeginUpdate()
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim Sale_Party_Name As String = ""
        Dim unit As String = ""

        ' Each figure has a per-party value and a per-group _tot total: the totals reset at the
        ' top of each group, and the party values reset for each party that returns a row.
        Dim SaleQty As Double = 0
        Dim SrtnQty As Double = 0
        Dim NetSaleQty As Double = 0
        Dim SaleQty_tot As Double = 0
        Dim SrtnQty_tot As Double = 0
        Dim NetSaleQty_tot As Double = 0
        Dim SaleAmt As Double = 0
        Dim SrtnAmt As Double = 0
        Dim NetSaleAmt As Double = 0
        Dim SaleAmt_tot As Double = 0
        Dim srtnamt_tot As Double = 0
        Dim NetSaleAmt_tot As Double = 0
        Dim saleVch As Double = 0
        Dim srtnVch As Double = 0
        Dim NetSaleVch As Double = 0
        Dim saleVch_tot As Double = 0
        Dim srtnVch_tot As Double = 0
        Dim NetSaleVch_tot As Double = 0
        ' Each row of this outer query is a candidate report row under "Party Group Name", taken
        ' in name order; parentgrp<>0 drops entries without a parent.
        SqlQuery = "select code, name from master1 where mastertype=1 and parentgrp<>0 order by name"
        rsQuery = New ADODB.Recordset
        ' The recordset's RecordCount is what the progress calculation divides by.
        rsQuery = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
        tmpcounter = 1
        Dim tmpMasterCode As String = ""
        Do While rsQuery.EOF = False
            ' The abort flag is shared state, read once per group; once it is True the loop ends
            ' and the list keeps the rows added so far.
            If AppGlobals.reportAbort = True Then
                Exit Do
            End If
            ' Progress is computed before the counter moves on, so with 4 groups the bar reads 25,
            ' 50, 75 and 100.
            PrgressBar.Value = (tmpcounter / (rsQuery.RecordCount)) * 100
            tmpcounter = tmpcounter + 1
            ' Every total starts at zero for each group, so a group whose parties return nothing
            ' fails every row gate below.
            SaleQty_tot = 0
            SrtnQty_tot = 0
            srtnamt_tot = 0
            NetSaleQty_tot = 0
            NetSaleQty = 0
            SaleQty = 0
            SrtnQty = 0
            SaleAmt = 0
            SrtnAmt = 0
            NetSaleAmt = 0
            saleVch = 0
            srtnVch = 0
            NetSaleVch = 0
            SaleAmt_tot = 0
            saleVch_tot = 0
            srtnVch_tot = 0
            NetSaleVch_tot = 0
            NetSaleAmt_tot = 0
            tmpMasterCode = ""
            Sale_Party_Name = ""
            ' A null group name leaves an empty name cell and an empty name field in the Tag.
            If Not IsDBNull(rsQuery.Fields("name").Value) Then
                Sale_Party_Name = rsQuery.Fields("name").Value
            End If

            ' Parties are the entries whose parent is this group and whose code appears as v150 on
            ' a trantype 1 row of voucher type 9 or 3; parties without such rows are never
            ' queried.
            Dim tmpSqlQuery As String = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in(9,3)) and parentgrp in (" & rsQuery.Fields("code").Value & ")"
            Dim rsTmp As New ADODB.Recordset
            rsTmp = QueryExecutor.RunSqlQueryReturn(tmpSqlQuery, 1)
            ' A group with no parties skips the inner loop and keeps its zero totals.
            If rsTmp.RecordCount > 0 Then
                Do While rsTmp.EOF = False
                    ' Each per-party query is built from correlated subqueries. Summed v145 gives
                    ' quantities, summed v151 gives amounts and counts from tran1 give voucher
                    ' numbers, each for type 9 and type 3 separately and each repeating the range
                    ' condition.
                    tmpQuery = "     select v80,(select sum(v145) from tran2 as t where t.v80=tran2.v80 and vchtype=9 and v80=" & rsTmp.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        ' SqlDate turns the CDate values into date literals for the comparison;
                        ' both ends of the range are inclusive.
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        ' Voucher numbers are compared as text after leading spaces are trimmed.
                        ' In a range of 100 to 200, voucher 15 also falls inside, since '15' sorts
                        ' after '100' and before '200'.
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If

                    ' The item condition applies only inside the quantity and amount sums.
                    tmpQuery = tmpQuery & " and  " & item_str & " ) as saleqty"
                    tmpQuery = tmpQuery & " , (select sum(v145) from tran2 as t where t.v80=tran2.v80 and vchtype=3 and v80=" & rsTmp.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If

                    tmpQuery = tmpQuery & " and  " & item_str & " ) as srtnqty"

                    tmpQuery = tmpQuery & " , (select sum(v151) from tran2 as t where t.v80=tran2.v80 and vchtype=9 and v80=" & rsTmp.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If

                    tmpQuery = tmpQuery & " and  " & item_str & " ) as saleamt"

                    tmpQuery = tmpQuery & " , (select sum(v151) from tran2 as t where t.v80=tran2.v80 and vchtype=3 and v80=" & rsTmp.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If

                    tmpQuery = tmpQuery & " and  " & item_str & " ) as srtnamt"

                    ' Voucher counts come from tran1, matched to the outer row through t.v1. They
                    ' carry the range condition but no item condition.
                    tmpQuery = tmpQuery & " ,(select count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=9 and v80=" & rsTmp.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If
                    tmpQuery = tmpQuery & " ) as salevch"

                    tmpQuery = tmpQuery & " ,(select count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=3 and v80=" & rsTmp.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If
                    tmpQuery = tmpQuery & " ) as srtnvch"

                    ' Party and unit names are looked up from master1 for each outer row, through
                    ' v80 and v4.
                    tmpQuery = tmpQuery & "  ,(select name from master1 as m where m.code=tran2.v80) as party"
                    tmpQuery = tmpQuery & "    ,(select name from master1 as m where m.code=tran2.v4) as unit"

                    ' The outer FROM repeats the party, transaction type, voucher types and range.
                    ' The account, item and MC conditions added below limit only which outer rows
                    ' exist. The subquery sums above are limited just by party, voucher type,
                    ' range and item.
                    tmpQuery = tmpQuery & "  from tran2 where trantype=1 and vchtype in (9,3) and v80=" & rsTmp.Fields("code").Value & " "

                    If ReportFilters(9) = "Date-Wise" Then
                        tmpQuery = tmpQuery & " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        tmpQuery = tmpQuery & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
                    End If

                    ' The account scope is applied per party: ONE matches name or alias, GROUP
                    ' uses the FillGroupString list, SELECTED uses AppGlobals.TempSelectedAccount,
                    ' CATEGORY uses a category code, and ALL adds nothing. A party outside the
                    ' scope yields no outer row and contributes nothing.
                    If ReportFilters(0) = "ONE" Then
                        tmpQuery = tmpQuery & " and v80 in  (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')) "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        tmpQuery = tmpQuery & " and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & Party_No & " -1 )) "
                    ElseIf ReportFilters(0) = "ALL" Then
                        tmpQuery = tmpQuery & " "
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        tmpQuery = tmpQuery & " and v80 in (" & AppGlobals.TempSelectedAccount & ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        tmpQuery = tmpQuery & " and v80 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"

                    End If

                    ' The item condition is rebuilt for the outer WHERE, with the same five cases
                    ' as item_str.
                    If ReportFilters(3) = "ONE" Then
                        tmpQuery = tmpQuery & "  and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "') ) "
                    ElseIf ReportFilters(3) = "GROUP" Then
                        ' group_str is recomputed for every party, so FillItemGroupString runs
                        ' once per party.
                        Dim group_str As String = FillItemGroupString(ReportFilters(4))
                        tmpQuery = tmpQuery & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & group_str & "-1))  "
                    ElseIf ReportFilters(3) = "SELECTED" Then
                        tmpQuery = tmpQuery & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
                    ElseIf ReportFilters(3) = "CATEGORY" Then
                        tmpQuery = tmpQuery & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ")"

                    ElseIf ReportFilters(3) = "ALL" Then
                        tmpQuery = tmpQuery & " and mastercode1 in (select code from master1 where mastertype=6 )  "
                    End If


                    ' MC conditions filter on tran2.mastercode2; ALL adds nothing.
                    If ReportFilters(6) = "ONE" Then
                        tmpQuery = tmpQuery & " and  tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
                    ElseIf ReportFilters(6) = "GROUP" Then
                        Dim mc_str As String = FillMCgroupString(ReportFilters(7))
                        tmpQuery = tmpQuery & " and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & mc_str & "-1)) "
                    ElseIf ReportFilters(6) = "ALL" Then
                        tmpQuery = tmpQuery & ""
                    ElseIf ReportFilters(6) = "SELECTED" Then
                        tmpQuery = tmpQuery & " and tran2.mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
                    End If
                    ' Grouping by v80 and v4 gives one row per party per unit. Each carries the party's
                    ' sums, so only the first is read.
                    tmpQuery = tmpQuery & " group by v80,v4 "
                    Dim rsTmp1 As New ADODB.Recordset
                    rsTmp1 = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                    ' An empty result adds nothing to the group and leaves Total_Col and the
                    ' per-party figures as they were.
                    If rsTmp1.EOF = False Then
                        ' Slots 0 to 15 are emptied whenever a party returns a row, so no cell
                        ' text from an earlier group's row carries into this one.
                        Total_Col(0) = ""
                        Total_Col(1) = ""
                        Total_Col(2) = ""
                        Total_Col(3) = ""
                        Total_Col(4) = ""
                        Total_Col(5) = ""
                        Total_Col(6) = ""
                        Total_Col(7) = ""
                        Total_Col(8) = ""
                        Total_Col(9) = ""
                        Total_Col(10) = ""
                        Total_Col(11) = ""
                        Total_Col(12) = ""
                        Total_Col(13) = ""
                        Total_Col(14) = ""
                        Total_Col(15) = ""
                        Col_NO = 0
                        unit = ""
                        SaleQty = 0
                        SrtnQty = 0
                        NetSaleQty = 0
                        SaleAmt = 0
                        SrtnAmt = 0
                        NetSaleAmt = 0
                        saleVch = 0
                        srtnVch = 0
                        NetSaleVch = 0
                        ' SQL gives NULL for a sum over no rows; a NULL leaves the figure at 0.
                        If Not IsDBNull(rsTmp1.Fields("unit").Value) Then
                            ' unit is overwritten by each party that returns a row, so the Unit
                            ' cell shows the unit of the last such party in the group.
                            unit = rsTmp1.Fields("unit").Value
                        End If

                        If Not (IsDBNull(rsTmp1.Fields("saleqty").Value)) Then
                            SaleQty = rsTmp1.Fields("saleqty").Value
                        End If
                        If Not (IsDBNull(rsTmp1.Fields("srtnqty").Value)) Then
                            SrtnQty = rsTmp1.Fields("srtnqty").Value
                        End If
                        If Not IsDBNull(rsTmp1.Fields("saleamt").Value) Then
                            SaleAmt = rsTmp1.Fields("saleamt").Value
                        End If
                        If Not IsDBNull(rsTmp1.Fields("srtnamt").Value) Then
                            SrtnAmt = rsTmp1.Fields("srtnamt").Value
                        End If
                        If Not IsDBNull(rsTmp1.Fields("salevch").Value) Then
                            saleVch = rsTmp1.Fields("salevch").Value
                        End If
                        If Not IsDBNull(rsTmp1.Fields("srtnvch").Value) Then
                            srtnVch = rsTmp1.Fields("srtnvch").Value
                        End If
                        ' The voucher total adds the two counts rather than netting them. The
                        ' quantities carry their stock sign (a sale below zero, a return above),
                        ' so they net by adding: 10 sold (-10) and 3 returned (3) give -7.
                        NetSaleVch = saleVch + srtnVch
                        NetSaleQty = SaleQty + SrtnQty
                        ' Amounts are netted by subtraction instead: 1000 sold and 150 returned
                        ' give 850.
                        NetSaleAmt = SaleAmt - SrtnAmt
                        ' Party figures are added to the group totals, which feed the single row
                        ' built after the party loop.
                        SaleQty_tot = SaleQty_tot + SaleQty
                        SrtnQty_tot = SrtnQty_tot + SrtnQty
                        SaleAmt_tot = SaleAmt_tot + SaleAmt
                        srtnamt_tot = srtnamt_tot + SrtnAmt
                        saleVch_tot = saleVch_tot + saleVch
                        srtnVch_tot = srtnVch_tot + srtnVch
                        NetSaleAmt_tot = NetSaleAmt_tot + NetSaleAmt
                        NetSaleQty_tot = NetSaleQty_tot + NetSaleQty
                        NetSaleVch_tot = NetSaleVch_tot + NetSaleVch
                        rsTmp1.MoveNext()
                    End If
                    ' Moves to the next party whether or not its query returned a row.
                    rsTmp.MoveNext()

                Loop
            End If

            ' Col_NO restarts so the group row is filled from the first column.
            Col_NO = 0

            If ReportFilters(19) = "Sales Only" Then
                ' A group enters the Sales Only report only when both its sale quantity and sale
                ' amount totals are nonzero, so a group with amounts but zero quantity is left
                ' out.
                If SaleQty_tot <> 0 And SaleAmt_tot <> 0 Then
                    Total_Col(Col_NO) = Sale_Party_Name
                    Col_NO = Col_NO + 1
                    If ReportFilters(15) = "Y" Then
                        ' The unit cell is written only when the Unit column exists, which keeps
                        ' later cells under their headers.
                        Total_Col(Col_NO) = unit
                        Col_NO = Col_NO + 1
                    End If

                    If ReportFilters(17) = "Y" Then
                        ' Sale quantities are stored below zero and are negated for display: a
                        ' total of -25 shows as 25, and the footer adds the same positive figure.
                        Total_Col(Col_NO) = FormatAmount((SaleQty_tot * -1), 2)
                        ' A blank footer slot is set to 0 before CDbl reads it, because CDbl fails
                        ' on blank text. The running total is kept as formatted text and parsed
                        ' back on each row, so FormatAmount's output must stay readable by CDbl.
                        If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                            Throw_Total_Footer(Col_NO) = 0
                        End If
                        Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + (SaleQty_tot * -1), 2)
                        Col_NO = Col_NO + 1
                    End If

                    ' The amount lands at whatever index Col_NO has reached: 1, 2 or 3, depending
                    ' on the unit and quantity columns.
                    Total_Col(Col_NO) = FormatAmount(SaleAmt_tot, 2)
                    If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                        Throw_Total_Footer(Col_NO) = 0
                    End If
                    Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + SaleAmt_tot, 2)
                    Col_NO = Col_NO + 1

                    If ReportFilters(18) = "Y" Then
                        ' The voucher count is stored into the string array as text and is not
                        ' added to any footer slot.
                        Total_Col(Col_NO) = saleVch_tot
                        Col_NO = Col_NO + 1
                    End If

                    ' total_Acc_side_optimize_list receives the finished cells and the group code
                    ' before the item is built from Total_Col.
                    Call UnitModule.total_Acc_side_optimize_list(MastList, Total_Col, 0, 1, 1, 1, rsQuery.Fields("code").Value)

                    Dim item_tot As New ListViewItem(Total_Col)
                    ' The Tag packs the report key, the group name, filters 3 to 19 and the group
                    ' code, separated by semicolons with one at the end. Filters 10 and 12 come
                    ' before 11 and 13, and any reader of the Tag must use that order.
                    item_tot.Tag = "SalesPartyWiseStandardDateVoucherWise11;" & Sale_Party_Name & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & ReportFilters(19) & ";" & rsQuery.Fields("code").Value & ";"
                    MastList.Items.Add(item_tot)
                End If
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                ' Returns mode shows a group only when both return totals are nonzero.
                If SrtnQty_tot <> 0 And srtnamt_tot <> 0 Then
                    Total_Col(Col_NO) = Sale_Party_Name
                    Col_NO = Col_NO + 1
                    If ReportFilters(15) = "Y" Then
                        Total_Col(Col_NO) = unit
                        Col_NO = Col_NO + 1
                    End If

                    If ReportFilters(17) = "Y" Then
                        ' The return quantity is shown with its stored sign and is not negated
                        ' like the sale quantity.
                        Total_Col(Col_NO) = FormatAmount((SrtnQty_tot), 2)
                        If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                            Throw_Total_Footer(Col_NO) = 0
                        End If
                        Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + SrtnQty_tot, 2)
                        Col_NO = Col_NO + 1
                    End If

                    Total_Col(Col_NO) = FormatAmount(srtnamt_tot, 2)
                    If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                        Throw_Total_Footer(Col_NO) = 0
                    End If
                    Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + srtnamt_tot, 2)
                    Col_NO = Col_NO + 1

                    If ReportFilters(18) = "Y" Then
                        Total_Col(Col_NO) = srtnVch_tot
                        Col_NO = Col_NO + 1
                    End If

                    Call UnitModule.total_Acc_side_optimize_list(MastList, Total_Col, 0, 1, 1, 1, rsQuery.Fields("code").Value)

                    Dim item_tot As New ListViewItem(Total_Col)
                    item_tot.Tag = "SalesPartyWiseStandardDateVoucherWise11;" & Sale_Party_Name & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & ReportFilters(19) & ";" & rsQuery.Fields("code").Value & ";"
                    MastList.Items.Add(item_tot)
                End If

            ElseIf ReportFilters(19) = "Net Sale" Then
                ' A group whose sales and returns cancel out in net quantity or net amount is left
                ' out of the Net Sale report.
                If NetSaleQty_tot <> 0 And NetSaleAmt_tot <> 0 Then
                    Total_Col(Col_NO) = Sale_Party_Name
                    Col_NO = Col_NO + 1
                    If ReportFilters(15) = "Y" Then
                        Total_Col(Col_NO) = unit
                        Col_NO = Col_NO + 1
                    End If

                    If ReportFilters(17) = "Y" Then
                        ' Net quantity is negated like the sale quantity, so a stored -7 shows as
                        ' 7.
                        Total_Col(Col_NO) = FormatAmount((NetSaleQty_tot * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                            Throw_Total_Footer(Col_NO) = 0
                        End If
                        Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + (NetSaleQty_tot * -1), 2)
                        Col_NO = Col_NO + 1
                    End If

                    Total_Col(Col_NO) = FormatAmount(NetSaleAmt_tot, 2)
                    If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                        Throw_Total_Footer(Col_NO) = 0
                    End If
                    Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + NetSaleAmt_tot, 2)
                    Col_NO = Col_NO + 1

                    If ReportFilters(18) = "Y" Then
                        ' The net voucher cell shows the sum of both counts.
                        Total_Col(Col_NO) = NetSaleVch_tot
                        Col_NO = Col_NO + 1
                    End If

                    Call UnitModule.total_Acc_side_optimize_list(MastList, Total_Col, 0, 1, 1, 1, rsQuery.Fields("code").Value)

                    Dim item_tot As New ListViewItem(Total_Col)
                    item_tot.Tag = "SalesPartyWiseStandardDateVoucherWise11;" & Sale_Party_Name & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & ReportFilters(19) & ";" & rsQuery.Fields("code").Value & ";"
                    MastList.Items.Add(item_tot)
                End If
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                ' The combined mode gates on the sale totals only, so a group with returns but no
                ' sales in the range gets no row.
                If SaleQty_tot <> 0 And SaleAmt_tot <> 0 Then
                    Total_Col(Col_NO) = Sale_Party_Name
                    Col_NO = Col_NO + 1
                    If ReportFilters(15) = "Y" Then
                        Total_Col(Col_NO) = unit
                        Col_NO = Col_NO + 1
                    End If

                    If ReportFilters(17) = "Y" Then
                        ' With quantity columns on, three cells are filled in header order: sale
                        ' negated, return as stored, net negated.
                        Total_Col(Col_NO) = FormatAmount((SaleQty_tot * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                            Throw_Total_Footer(Col_NO) = 0
                        End If
                        Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + (SaleQty_tot * -1), 2)
                        Col_NO = Col_NO + 1

                        Total_Col(Col_NO) = FormatAmount(SrtnQty_tot, 2)
                        If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                            Throw_Total_Footer(Col_NO) = 0
                        End If
                        Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + SrtnQty_tot, 2)
                        Col_NO = Col_NO + 1

                        Total_Col(Col_NO) = FormatAmount((NetSaleQty_tot * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                            Throw_Total_Footer(Col_NO) = 0
                        End If
                        Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + (NetSaleQty_tot * -1), 2)
                        Col_NO = Col_NO + 1

                    End If

                    ' The three amount cells always follow the quantities, each added to its own
                    ' footer slot.
                    Total_Col(Col_NO) = FormatAmount(SaleAmt_tot, 2)
                    If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                        Throw_Total_Footer(Col_NO) = 0
                    End If
                    Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + SaleAmt_tot, 2)
                    Col_NO = Col_NO + 1

                    Total_Col(Col_NO) = FormatAmount(srtnamt_tot, 2)
                    If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                        Throw_Total_Footer(Col_NO) = 0
                    End If
                    Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + srtnamt_tot, 2)
                    Col_NO = Col_NO + 1

                    Total_Col(Col_NO) = FormatAmount((NetSaleAmt_tot), 2)
                    If Len(Trim(Throw_Total_Footer(Col_NO))) = 0 Then
                        Throw_Total_Footer(Col_NO) = 0
                    End If
                    Throw_Total_Footer(Col_NO) = FormatAmount(CDbl(Throw_Total_Footer(Col_NO)) + (NetSaleAmt_tot), 2)
                    Col_NO = Col_NO + 1

                    If ReportFilters(18) = "Y" Then
                        ' These two counts land in the two columns added by the separate check
                        ' after the column setup.
                        Total_Col(Col_NO) = saleVch_tot
                        Col_NO = Col_NO + 1
                        Total_Col(Col_NO) = srtnVch_tot
                        Col_NO = Col_NO + 1
                    End If

                    Call UnitModule.total_Acc_side_optimize_list(MastList, Total_Col, 0, 1, 1, 1, rsQuery.Fields("code").Value)

                    Dim item_tot As New ListViewItem(Total_Col)
                    item_tot.Tag = "SalesPartyWiseStandardDateVoucherWise11;" & Sale_Party_Name & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(18) & ";" & ReportFilters(19) & ";" & rsQuery.Fields("code").Value & ";"
                    MastList.Items.Add(item_tot)
                End If

            End If

            ' The recordset advances even for groups without a row, keeping the progress counter
            ' in step with it.
            rsQuery.MoveNext()

        Loop

        ' EndUpdate pairs with BeginUpdate and repaints the list once with every added row.
        MastList.EndUpdate()
        ' Both flags are left True when the load ends; unless reportAbort is cleared before the
        ' next run's loop, that loop stops at its first group.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' DoEvents lets the hidden bar and the filled list repaint before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
