' Builds an item-wise sales and sales-return summary in a ListView for either a date range or a
' voucher-number range. The single method first lays out columns from the report mode in
' ReportFilters(19) and the amount, GST and voucher-count switches in ReportFilters(16) to (18),
' then fills the header labels from the scope filters. It composes one grouped SQL query over
' tran2, runs it through QueryExecutor, and merges the sale and return records of each item and
' unit into one ListView row. Running column totals are kept as strings in Throw_Total_Footer,
' indexed by the same position as the row cell they total. The shared flags reportAbort,
' tmpentercnt and ReportReload let a repeated call with the refresh box ticked stop a load, and
' reportAbort is checked before each row is built.
Imports GALRAZO.GlobalModule
Imports DenGlobals = GALRAZO.GlobalModule
Partial Public Class SaleAnalysRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 to 2 hold the item scope and its group or name, 3 to 5
    ''' the account scope, 6 to 8 the MC scope, 9 chooses "Date-Wise" or voucher numbers, 10 and 12
    ''' are the voucher bounds, 11 and 13 the date bounds, 14 the master1 column used as item name,
    ''' 15 the unit level, 16 to 18 the Y switches for amounts, GST and voucher counts, and 19 the
    ''' report mode. Every parameter is ByRef, so the caller sees the cleared footers, new labels
    ''' and the updated ReportReload.
    ''' </summary>
    Public Sub loadSale_Analysis_Item_Date_VchNo_Wise3(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String _
                                            , ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label _
                                            , ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts outer loop passes and drives the progress bar; one pass can consume more than one
        ' record.
        Dim cRecCont As Long
        ' Acts as a cancel toggle: when a load has already set ReportReload and the refresh box is
        ' ticked, this call only raises reportAbort, which the record loop below checks, then
        ' hides the progress bar and returns without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marks a load as in progress, so a further call with the refresh box ticked takes the
        ' cancel path above instead of starting over.
        ReportReload = True

        LableHading.Text = "Item Wise Sales (Date Range)"
        Dim tmpAccGroup As String = ""
        ' The account group codes are resolved only for the GROUP scope; tmpAccGroup stays empty
        ' otherwise and is used only in the account GROUP clause of the query.
        If ReportFilters(3) = "GROUP" Then
            tmpAccGroup = GetMasterCodes2(ReportFilters(4), False)
        End If

        ' Per-row accumulators; they are reset at the start of each outer pass, so values from one
        ' item never carry into the next.
        Dim SalesQty As Double, SalesRetQty As Double, NetSaleQty As Double, NetSaleAmt As Double
        ' The list is emptied of rows and columns before new columns are added, so a rerun never
        ' stacks a second set of columns onto the first.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearFooterAndHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim Mrs As New ADODB.Recordset
        ' Column order here must match the order in which cells are filled below: name, unit,
        ' quantities, then amounts, GST and voucher counts. The cell index also selects the
        ' Throw_Total_Footer slot, so a column added or moved here must be added or moved in the
        ' filling code too.
        MastList.Columns.Add("Item Name", 280, HorizontalAlignment.Left) '0
        MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left) '1
        ' Quantity columns depend on the mode: one for "Net Sale", "Sales Only" and "Sales Return
        ' Only", three for "Sales And Sales Return". A mode string matching none of these adds no
        ' quantity column.
        If ReportFilters(19) = "Net Sale" Then
            MastList.Columns.Add("Net Sale Qty", 100, HorizontalAlignment.Right) '2
        ElseIf ReportFilters(19) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right) '2
            MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right) '3
            MastList.Columns.Add("Net Sale Qty", 100, HorizontalAlignment.Right) '4
        ElseIf ReportFilters(19) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right) '2
        ElseIf ReportFilters(19) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' Amount columns appear only when ReportFilters(16) is "Y"; each mode ends with an "Avg
        ' Price" column.
        If ReportFilters(16) = "Y" Then
            If ReportFilters(19) = "Net Sale" Then
                MastList.Columns.Add("Net Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Net Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If

        ' GST columns appear only when ReportFilters(17) is "Y"; both net modes show separate sale
        ' and return GST.
        If ReportFilters(17) = "Y" Then
            If ReportFilters(19) = "Net Sale" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Voucher-count columns appear only when ReportFilters(18) is "Y", using the same sale and
        ' return split as the GST columns.
        If ReportFilters(18) = "Y" Then
            If ReportFilters(19) = "Net Sale" Then
                MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
            End If

        End If

        ' Details view with gridlines and full-row selection is set before the column layout is
        ' handed to FillMasterListViewColumnWise under its report key.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ''MASTERLIST CUSTOMIZE : 11-10-04
        Call FillMasterListViewColumnWise("SalesItemWiseStandardDateVoucherWise", MastList)

        ' Holds one row's cells, indices 0 to 12. The widest layout, "Sales And Sales Return" with
        ' all three switches on, needs 2 + 3 + 4 + 2 + 2 = 13 cells, which fills it exactly.
        Dim tmpArr(12) As String
        Dim lvt1 As ListViewItem
        Dim IGSTAMount As Double = 0.0
        Dim CGSTAMount As Double = 0.0
        Dim SGSTAMount As Double = 0.0
        Dim SalesAmt As Double
        Dim SalesRetAmt As Double
        Dim NetGSTAmount As Double
        ' tmttt is the running cell position within a row and also the index into
        ' Throw_Total_Footer; it is reset to 0 for each item.
        Dim tmttt As Double = 0.0
        Dim rcno As String = ""
        ClearFooterAndHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Header line for the item scope; GROUP shows the group from ReportFilters(1), ONE and
        ' CATEGORY show the name from ReportFilters(2).
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item :" + " " + "All Items "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item :" + " " + "Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If

        ' Header line for the account scope; GROUP shows ReportFilters(4), ONE and CATEGORY show
        ' ReportFilters(5).
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account :" + " " + "All Accounts "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account :" + " " + "Selected "

        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
        End If

        ' Header line for the MC scope; it has no CATEGORY case, matching the MC clauses in the
        ' query.
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC :" + " " + "All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC :" + " " + "Selected "
        End If


        ' Date ranges are shown through DataBaseDateToDisplayDate2 when the company date type is
        ' ConstDatetypeAD, and otherwise as dd-MM-yyyy.
        If ReportFilters(9) = "Date-Wise" Then
            If Comp_CompanyDateType = ConstDatetypeAD Then
                Lbl_Header5.Text = "Date From : " + DataBaseDateToDisplayDate2(CType(ReportFilters(11), Date)) + " To : " + DataBaseDateToDisplayDate2(CType(ReportFilters(13), Date))
            Else
                Lbl_Header5.Text = "Date From : " + Format(CDate(ReportFilters(11)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
            End If
        Else
            If Comp_CompanyDateType = ConstDatetypeAD Then
                ' Voucher-number ranges produce the same text under both date types.
                Lbl_Header5.Text = "Vch No. From : " + Format(ReportFilters(10), "") + " To : " + Format(ReportFilters(12), "")
            Else
                Lbl_Header5.Text = "Vch No. From : " + Format(ReportFilters(10), "") + " To : " + Format(ReportFilters(12), "")
            End If
        End If

        Dim Qrystr As String
        ' Each result row is one item, unit and voucher type group: amt sums v151, vchcount counts
        ' the matching tran2 rows, and the three subqueries attach summed IGST, CGST and SGST.
        Qrystr = " SELECT   vchtype,mastercode1,sum(v151) as amt , sum(v3) as taxable,count(vchcode) as vchcount , "
        ' Each GST subquery sums GSTSummary rows for the same item code and the same voucher type
        ' as the group.
        Qrystr += "    (select sum(igstamt) from GSTSummary as g where g.itemcode=tran2.mastercode1 and g.vchtype=tran2.vchtype) as igst,"
        Qrystr += "    (select sum(cgstamt) from GSTSummary as g where g.itemcode=tran2.mastercode1 and g.vchtype=tran2.vchtype) as cgst, "
        Qrystr += "    (select  sum(sgstamt) from GSTSummary as g where g.itemcode=tran2.mastercode1 and g.vchtype=tran2.vchtype) as sgst "
        ' ReportFilters(15) picks the quantity column and the unit name: "Main" sums v145 and
        ' names the unit from tran2.v4, "Sub" sums v147 and names it from the item master's v8,
        ' and anything else sums v146 and names it from the item master's v4. Each sum is negated.
        If ReportFilters(15) = "Main" Then
            Qrystr += " ,sum(v145 * -1) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
        ElseIf ReportFilters(15) = "Sub" Then
            Qrystr += " ,sum(v147 * -1) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
        Else
            Qrystr += " ,sum(v146 * -1) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
        End If
        ' The item name is read from whichever master1 column ReportFilters(14) names, spliced in
        ' as given.
        Qrystr = Qrystr + " ," + "(select " & ReportFilters(14) & " from master1 where code in(tran2.mastercode1)) as itemname  "
        ' Only trantype 1 rows of voucher types 9 and 3 are read; the loop treats 9 as sales and 3
        ' as sales returns.
        Qrystr += " from tran2 where trantype=1 and vchtype in(9,3) " ' by default columns are selected on 2 (i.e for sales and sales return)
        If ReportFilters(9) = "Date-Wise" Then  ' it cannot be clubbed with else part because, it runs on double quotes now but orginally it is single quotes (for vch no.s)
            ' Both date bounds are inclusive and are rendered for SQL by GetDateForQuery.
            Qrystr = Qrystr + " and dated >= " + GetDateForQuery(CDate(ReportFilters(11)), 0, False) + "  and dated <= " + GetDateForQuery(CDate(ReportFilters(13)), 0, False) + " "
        Else
            ' Voucher numbers are compared as trimmed text, not as numbers, so "10" sorts before
            ' "9" and a range from "1" to "9" also takes in "10". Single quotes are doubled to
            ' keep the literal intact.
            Qrystr = Qrystr + " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(10)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(12)), "'", "''") & "' "
        End If
        If ReportFilters(0) = "ONE" Then
            ' ONE matches an item master (mastertype 6) by either its name or its alias, with
            ' quotes doubled.
            Qrystr = Qrystr + " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The appended -1 gives the IN list a final element, so it stays well formed even when
            ' GetMasterCodes returns no codes.
            Qrystr = Qrystr + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + GetMasterCodes(ReportFilters(1)) + "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            Qrystr = Qrystr + ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedItem is a code list prepared elsewhere and inserted into the IN clause
            ' exactly as it stands.
            Qrystr = Qrystr + " and mastercode1 in (" + TempSelectedItem + ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category name is turned into a code with MasterName2Code using type 121, and
            ' items are matched through mastercategory.
            Qrystr = Qrystr + " and mastercode1 in (select mastercode from mastercategory where catecode = " + CStr(MasterData.MasterName2Code(ReportFilters(2), 121, 0)) + ")"
        End If

        If ReportFilters(3) = "ONE" Then
            ' Account filters do not apply to tran2 directly; they keep only vouchers whose tran1
            ' header has a matching party in v1, with accounts as mastertype 2.
            Qrystr = Qrystr + " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "')) )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            Qrystr = Qrystr + " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" + tmpAccGroup + " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Qrystr = Qrystr + " and  vchcode in (select vchcode  from tran1 where v1 in (" + TempSelectedAccount + ")) "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            ' Account categories are resolved with type 101, a different type from the item
            ' categories above.
            Qrystr = Qrystr + " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" + CStr(MasterData.MasterName2Code(ReportFilters(5), 101, 0)) + ")) "
        End If

        If ReportFilters(6) = "ONE" Then    'select item from mastertype 11
            ' MC filters match mastercode2 against masters of mastertype 11, by name or alias for
            ' ONE.
            Qrystr = Qrystr + " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            Qrystr = Qrystr + "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + GetMasterCodesMC(ReportFilters(7)) + "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            Qrystr = Qrystr + ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            Qrystr = Qrystr + "  and mastercode2 in (" + TempSelectedMC + ") "
        End If

        ' Grouping by item, v4 and voucher type gives up to one sales row and one return row per
        ' item and unit. Ordering by item keeps those rows next to each other, which is what the
        ' inner merge loop relies on.
        Qrystr = Qrystr & " group by mastercode1,v4,vchtype" & _
                     "  order by mastercode1 desc, v4"

        Qrystr = Qrystr + "  "

        Qrystr = Qrystr + "  "

        Qrystr = Qrystr + "  "


        ' Runs the composed query; RecordCount is read below for the progress bar.
        Mrs = QueryExecutor.RunSqlQueryReturn(Qrystr, 1)
        Dim NetGstPer As String = ""
        ' Starting at 1 means the first pass already shows progress above zero.
        cRecCont = 1
        While Mrs.EOF = False
            ' reportAbort can be raised by a cancelling call; the recordset is closed before
            ' returning, and the rows added so far stay in the list.
            If reportAbort = True Then
                Mrs.Close()
                Exit Sub
            End If
            ' Example: on the 5th pass over a 20-record set the bar shows CInt(5 / 20 * 100) = 25.
            PrgressBar.Value = CInt(cRecCont / Mrs.RecordCount * 100)
            cRecCont = cRecCont + 1
            ' Cells 0 to 9 are blanked for the new row; cells that a layout never fills stay empty
            ' strings.
            tmpArr(0) = ""
            tmpArr(1) = ""
            tmpArr(2) = ""
            tmpArr(3) = ""
            tmpArr(4) = ""
            tmpArr(5) = ""
            tmpArr(6) = ""
            tmpArr(7) = ""
            tmpArr(8) = ""
            tmpArr(9) = ""

            ' The voucher counts are declared inside the loop with initial values, so they restart
            ' at zero for each item.
            Dim NetSaleBills As Double = 0.0
            Dim SalesRetBills As Double = 0.0
            SalesQty = 0.0
            SalesRetQty = 0.0
            SalesAmt = 0.0
            SalesRetAmt = 0.0
            NetSaleQty = 0.0
            NetSaleAmt = 0.0
            Dim SaleTaxAmount As Double = 0.0
            Dim SaleRetTaxAmount As Double = 0.0
            tmttt = 0.0
            NetGSTAmount = 0.0
            ' The group key is captured before the merge loop moves the recordset, so the name and
            ' unit shown belong to the first record of the group.
            Dim CurItemCode As String = Mrs.Fields("mastercode1").Value.ToString()
            Dim CurItemName As String = Mrs.Fields("itemname").Value.ToString()
            Dim CurUnit As String = Mrs.Fields("unit").Value.ToString()
            ' Runs at least once, which is sound because the outer While has just checked EOF; it
            ' folds every consecutive record with the same item code and unit into one set of
            ' totals.
            Do
            ' GST values are per record and are reset so a null field never reuses the previous
            ' record's amount.
            IGSTAMount = 0.0
            CGSTAMount = 0.0
            SGSTAMount = 0.0


            '************ find igst , cgst and sgst

            If IsDBNull(Mrs.Fields("igst").Value) = False Then
                ' Null GST sums, as when no GSTSummary rows match, are left at 0.
                IGSTAMount = CDbl(Mrs.Fields("igst").Value)
            End If
            If IsDBNull(Mrs.Fields("cgst").Value) = False Then
                CGSTAMount = CDbl(Mrs.Fields("cgst").Value)
            End If
            If IsDBNull(Mrs.Fields("sgst").Value) = False Then
                SGSTAMount = CDbl(Mrs.Fields("sgst").Value)
            End If
            ''net sales
            If Mrs.Fields("vchtype").Value = 9 Then
                ' Sales records add their voucher count, quantity and amount to the sales side;
                ' null aggregates are skipped.
                If IsDBNull(Mrs.Fields("vchcount").Value) = False Then
                    NetSaleBills = NetSaleBills + Mrs.Fields("vchcount").Value
                End If
                If IsDBNull(Mrs.Fields("qty").Value) = False Then
                    SalesQty = SalesQty + Mrs.Fields("qty").Value
                End If
                If IsDBNull(Mrs.Fields("amt").Value) = False Then
                    SalesAmt = SalesAmt + Mrs.Fields("amt").Value
                End If

                ' The three GST components of each sales record are added together into one sales
                ' tax figure.
                SaleTaxAmount = SaleTaxAmount + IGSTAMount + CGSTAMount + SGSTAMount

            End If

            ''Sales Return
            If Mrs.Fields("vchtype").Value = 3 Then
                ' Return records fill the return side the same way, including their own tax total.
                If IsDBNull(Mrs.Fields("vchcount").Value) = False Then
                    SalesRetBills = SalesRetBills + Mrs.Fields("vchcount").Value
                End If
                If IsDBNull(Mrs.Fields("qty").Value) = False Then
                    SalesRetQty = SalesRetQty + Mrs.Fields("qty").Value
                End If
                If IsDBNull(Mrs.Fields("amt").Value) = False Then
                    SalesRetAmt = SalesRetAmt + Mrs.Fields("amt").Value
                End If

                SaleRetTaxAmount = SaleRetTaxAmount + IGSTAMount + CGSTAMount + SGSTAMount
            End If
            ' Moving first and testing EOF before reading fields matters: AndAlso stops the
            ' condition before the field reads once the last record has been consumed.
            Mrs.MoveNext()
            Loop While Mrs.EOF = False AndAlso Mrs.Fields("mastercode1").Value.ToString() = CurItemCode AndAlso Mrs.Fields("unit").Value.ToString() = CurUnit

            ' Quantities are added but amounts are subtracted. For example, if the query yields 10
            ' for sales and -2 for returns, NetSaleQty is 8, while amounts of 1000 and 200 give
            ' NetSaleAmt 800.
            If ReportFilters(19) = "Net Sale" Then
                NetSaleQty = SalesQty + SalesRetQty
                NetSaleAmt = SalesAmt - SalesRetAmt
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                NetSaleQty = SalesQty + SalesRetQty
                NetSaleAmt = SalesAmt - SalesRetAmt
            ElseIf ReportFilters(19) = "Sales Only" Then
                NetSaleQty = SalesQty
                NetSaleAmt = SalesAmt
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                NetSaleQty = SalesRetQty
                NetSaleAmt = SalesRetAmt
            End If


            rcno = ""
            '' 10  if qty is zero (0) it will not enter in the list view

            '***** to check whole row , for Net,sales and sales rerurn zero checking

            If NetSaleQty <> 0 Or (ReportFilters(19) = "Sales And Sales Return" And SalesQty <> 0) Then
                ' Reached only when the net quantity is non-zero, or, in "Sales And Sales Return"
                ' mode, when the sales quantity is non-zero. Sales of 5 and returns of -5 give a
                ' net of 0, so the row is hidden in "Net Sale" mode but shown in the combined
                ' mode.
                tmpArr(tmttt) = CurItemName
                tmttt = tmttt + 1
                tmpArr(tmttt) = CurUnit
                tmttt = tmttt + 1
                '' calculate netsale qty

                If ReportFilters(19) = "Net Sale" Then
                    ' Cells show the absolute value and footers add the absolute value: a
                    ' NetSaleQty of -5 displays as 5.00 and adds 5 to the column total.
                    If NetSaleQty > 0 Then
                        tmpArr(tmttt) = FormatDecimal(NetSaleQty, 2)
                        ' An empty footer slot is seeded with 0 so that CDbl on the next line has
                        ' a number to read.
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        ' Totals round-trip through formatted strings: a footer of "12.50" plus 3
                        ' becomes "15.50", which the next row parses back with CDbl.
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleQty), 2)
                    Else
                        tmpArr(tmttt) = FormatDecimal(NetSaleQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleQty * -1), 2)
                    End If
                    tmttt = tmttt + 1
                ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                    ' Sale, return and net quantities fill three consecutive cells, each with its
                    ' own footer total.
                    If SalesQty > 0 Then
                        tmpArr(tmttt) = FormatDecimal(SalesQty, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesQty), 2)
                    Else
                        tmpArr(tmttt) = FormatDecimal(SalesQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesQty * -1), 2)
                    End If
                    tmttt = tmttt + 1
                    If SalesRetQty > 0 Then
                        tmpArr(tmttt) = FormatDecimal(SalesRetQty, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetQty), 2)
                    Else
                        tmpArr(tmttt) = FormatDecimal(SalesRetQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetQty * -1), 2)
                    End If
                    tmttt = tmttt + 1
                    If NetSaleQty > 0 Then
                        tmpArr(tmttt) = FormatDecimal(NetSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleQty), 2)
                    Else
                        tmpArr(tmttt) = FormatDecimal(NetSaleQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleQty * -1), 2)
                    End If
                    tmttt = tmttt + 1
                ElseIf ReportFilters(19) = "Sales Only" Then
                    ' "Sales Only" shows only the sales quantity, which equals NetSaleQty in this
                    ' mode.
                    If SalesQty > 0 Then
                        tmpArr(tmttt) = FormatDecimal(SalesQty, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesQty), 2)
                    Else
                        tmpArr(tmttt) = FormatDecimal(SalesQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesQty * -1), 2)
                    End If
                    tmttt = tmttt + 1
                ElseIf ReportFilters(19) = "Sales Return Only" Then
                    ' "Sales Return Only" shows only the return quantity, again as an absolute
                    ' value.
                    If SalesRetQty > 0 Then
                        tmpArr(tmttt) = FormatDecimal(SalesRetQty, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetQty), 2)
                    Else
                        tmpArr(tmttt) = FormatDecimal(SalesRetQty * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                            Throw_Total_Footer(tmttt) = 0
                        End If
                        Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetQty * -1), 2)
                    End If
                    tmttt = tmttt + 1
                End If

                ' Amount cells follow the quantity cells, so their index depends on how many
                ' quantity cells the mode wrote.
                If ReportFilters(16) = "Y" Then
                    If ReportFilters(19) = "Net Sale" Then
                        If NetSaleAmt > 0 Then
                            ' The net amount cell and footer use the absolute value, as for
                            ' quantities.
                            tmpArr(tmttt) = FormatDecimal(NetSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleAmt), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(NetSaleAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleAmt * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        ''****************  to show average price, divivde net amount with net qty
                        If NetSaleQty <> 0 Then
                            ' The average price keeps its sign and is not added to any footer: 800
                            ' over 8 gives 100.00, and a zero quantity shows 0.00 instead of
                            ' dividing.
                            tmpArr(tmttt) = FormatDecimal(NetSaleAmt / NetSaleQty, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(0, 2)
                        End If
                        tmttt = tmttt + 1
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        ' Sales amount, return amount and net amount fill three cells before the
                        ' average price.
                        If SalesAmt > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SalesAmt, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesAmt), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesAmt * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        If SalesRetAmt > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SalesRetAmt, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetAmt), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesRetAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetAmt * -1), 2)
                        End If

                        tmttt = tmttt + 1
                        If NetSaleAmt > 0 Then
                            tmpArr(tmttt) = FormatDecimal(NetSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleAmt), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(NetSaleAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(NetSaleAmt * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        ''****************  to show average price, divivde net amount with net qty
                        If NetSaleQty <> 0 Then
                            ' The average is net amount over net quantity, so with 800 and 8 the
                            ' cell shows 100.00.
                            tmpArr(tmttt) = FormatDecimal(NetSaleAmt / NetSaleQty, 2)
                            tmttt = tmttt + 1
                        Else
                            tmpArr(tmttt) = FormatDecimal(0, 2)
                            tmttt = tmttt + 1
                        End If
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        If SalesAmt > 0 Then
                            ' For "Sales Only" the amount and average use the sales figures alone.
                            tmpArr(tmttt) = FormatDecimal(SalesAmt, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesAmt), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesAmt * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        ''****************  to show average price, divivde net amount with net qty
                        If SalesQty <> 0 Then
                            ' For example, a sales amount of 1200 over a quantity of 10 gives an
                            ' average price of 120.00.
                            tmpArr(tmttt) = FormatDecimal(SalesAmt / SalesQty, 2)
                            tmttt = tmttt + 1
                        Else
                            tmpArr(tmttt) = FormatDecimal(0, 2)
                            tmttt = tmttt + 1
                        End If
                    ElseIf ReportFilters(19) = "Sales Return Only" Then
                        If SalesRetAmt > 0 Then
                            ' For "Sales Return Only" the amount and average use the return
                            ' figures alone.
                            tmpArr(tmttt) = FormatDecimal(SalesRetAmt, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetAmt), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesRetAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SalesRetAmt * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        ''****************  to show average price, divivde net amount with net qty
                        If SalesRetQty <> 0 Then
                            ' Returns with an amount of 300 over a quantity of 3 give an average
                            ' price of 100.00; a zero quantity shows 0.00.
                            tmpArr(tmttt) = FormatDecimal(SalesRetAmt / SalesRetQty, 2)
                            tmttt = tmttt + 1
                        Else
                            tmpArr(tmttt) = FormatDecimal(0, 2)
                            tmttt = tmttt + 1
                        End If
                    End If

                End If

                ' GST cells follow the amount cells; each is the IGST, CGST and SGST sum gathered
                ' in the merge loop, shown as an absolute value.
                If ReportFilters(17) = "Y" Then
                    If ReportFilters(19) = "Net Sale" Then
                        ' In "Net Sale" mode sale GST and return GST are shown side by side, not
                        ' netted against each other.
                        If SaleTaxAmount > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SaleTaxAmount, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleTaxAmount), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SaleTaxAmount * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleTaxAmount * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        If SaleRetTaxAmount > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SaleRetTaxAmount, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleRetTaxAmount), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SaleRetTaxAmount * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleRetTaxAmount * -1), 2)
                        End If
                        tmttt = tmttt + 1
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        If SaleTaxAmount > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SaleTaxAmount, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleTaxAmount), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SaleTaxAmount * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleTaxAmount * -1), 2)
                        End If
                        tmttt = tmttt + 1
                        If SaleRetTaxAmount > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SaleRetTaxAmount, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleRetTaxAmount), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SaleRetTaxAmount * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleRetTaxAmount * -1), 2)
                        End If
                        tmttt = tmttt + 1
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        ' "Sales Only" shows sale GST alone.
                        If SaleTaxAmount > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SaleTaxAmount, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleTaxAmount), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SaleTaxAmount * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleTaxAmount * -1), 2)
                        End If
                        tmttt = tmttt + 1
                    ElseIf ReportFilters(19) = "Sales Return Only" Then
                        ' "Sales Return Only" shows return GST alone.
                        If SaleRetTaxAmount > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SaleRetTaxAmount, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleRetTaxAmount), 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SaleRetTaxAmount * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmttt))) = 0 Then
                                Throw_Total_Footer(tmttt) = 0
                            End If
                            Throw_Total_Footer(tmttt) = FormatDecimal(CDbl(Throw_Total_Footer(tmttt)) + CDbl(SaleRetTaxAmount * -1), 2)
                        End If
                        tmttt = tmttt + 1
                    End If

                End If


                ' Voucher counts are shown with two decimals and, unlike the other numeric cells,
                ' are not added to Throw_Total_Footer.
                If ReportFilters(18) = "Y" Then
                    If ReportFilters(19) = "Net Sale" Then
                        If NetSaleBills > 0 Then
                            ' NetSaleBills holds the sales voucher count, taken from vchcount of
                            ' the type 9 records.
                            tmpArr(tmttt) = FormatDecimal(NetSaleBills, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(NetSaleBills * -1, 2)
                        End If
                        tmttt = tmttt + 1
                        If SalesRetBills > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SalesRetBills, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesRetBills * -1, 2)
                        End If
                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        ' The combined mode shows the sales count, then the return count, each as
                        ' a positive value.
                        If NetSaleBills > 0 Then
                            tmpArr(tmttt) = FormatDecimal(NetSaleBills, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(NetSaleBills * -1, 2)
                        End If
                        tmttt = tmttt + 1
                        If SalesRetBills > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SalesRetBills, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesRetBills * -1, 2)
                        End If
                        tmttt = tmttt + 1
                    ElseIf ReportFilters(19) = "Sales Only" Then
                        ' "Sales Only" shows the sales voucher count alone.
                        If NetSaleBills > 0 Then
                            tmpArr(tmttt) = FormatDecimal(NetSaleBills, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(NetSaleBills * -1, 2)
                        End If
                        tmttt = tmttt + 1
                    ElseIf ReportFilters(19) = "Sales Return Only" Then
                        ' "Sales Return Only" shows the return voucher count alone.
                        If SalesRetBills > 0 Then
                            tmpArr(tmttt) = FormatDecimal(SalesRetBills, 2)
                        Else
                            tmpArr(tmttt) = FormatDecimal(SalesRetBills * -1, 2)
                        End If
                        tmttt = tmttt + 1
                    End If
                End If

                ' The row takes all 13 cells of tmpArr; cells beyond the filled ones are empty
                ' strings.
                lvt1 = New ListViewItem(tmpArr)
                ' The Tag holds a semicolon-separated record for the row: the marker
                ' "DateVchItemTrans", the item name looked up from its code, fixed "All" values
                ' with empty slots, then selected filter values.
                lvt1.Tag = "DateVchItemTrans;" & MasterData.MasterCode2Name(CLng(CurItemCode)) & ";" & "All" & ";" & ";" & ";" & "All" & ";" & ";" & ";"
                ' The filter values are appended in the order 9, 10, 12, 11, 13, 14, 15, 16, 17,
                ' 20, 19, not in index order, so anything splitting this Tag must follow this
                ' order.
                lvt1.Tag = lvt1.Tag & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(20) & ";" & ReportFilters(19) & ";"
                ' Then every filter from index 3 up to the second-to-last is appended, so some
                ' values such as 9 to 17 appear twice in the Tag.
                For tmpi As Integer = 3 To ReportFilters.Count - 2
                    lvt1.Tag = lvt1.Tag & ReportFilters(tmpi) & ";"
                Next

                ' Only rows that passed the quantity test above are added to the list.
                MastList.Items.Add(lvt1)
            End If
        End While
        ' Closed only on normal completion; the abort path closes it itself before returning.
        Mrs.Close()

        ' The end of a completed load sets the same flags and hides the progress bar, just as the
        ' cancel path at the top does.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
