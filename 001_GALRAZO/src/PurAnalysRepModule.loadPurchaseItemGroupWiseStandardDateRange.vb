' Builds an item-group purchase analysis for a date range into a ListView, one row per top-level
' master1 group, with quantities, amounts, average price, tax and voucher counts for that group's
' child items. ReportFilters decides which columns exist, and then, in a loop over groups, which
' cells are filled. The column blocks and the cell blocks must therefore add entries in the same
' order. Per group, one SQL statement of scalar subqueries reads tran1, tran2 and gstsummary
' totals. Column totals build up in Throw_Total_Footer, while the AppGlobals reportAbort and
' tmpentercnt flags link the run to the caller's refresh and cancel state.
Partial Public Class PurAnalysRepModule
#Region "AllItemMasterGroupWiseReportCode"

#Region "   AllPartyMasterBillAllWise"

    ''' <summary>
    ''' ReportFilters is read by position. (0) is "Y" or "N" for the material-center filter, (1) is
    ''' the material-center name, (2) and (3) are the from and to dates passed through CDate, and
    ''' (5) is an SQL expression spliced in as the group name. (6), (7), (8) and (10) are "Y"
    ''' switches for amounts, zero rows, tax and voucher counts, and (9) is the mode text. (4) and
    ''' (11) are only copied into each row's Tag.
    ''' </summary>
    Public Sub loadPurchaseItemGroupWiseStandardDateRange(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counter is the 1-based position of the current group, and the progress bar percentage is
        ' taken from it.
        Dim Counter As Long
        ' When Refresh is ticked and a report has already loaded, the method only marks the run
        ' finished and leaves, so the existing list is kept instead of being rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the hidden progress bar repaint before control returns to the form.
            Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is ByRef, so setting it here tells the caller that a load has happened.
            ' The next call with Refresh ticked then takes the early exit above.
            ReportReload = True
        End If


        LableHading.Text = "Item Group Wise Purchase Analysis (Date Range)"

        ' Both items and columns are cleared because the column set depends on the current filters
        ' and may differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The shared header/footer setup runs before this report's own header texts, so the lines
        ' below overwrite whatever defaults it sets for Lbl_Header3 and Lbl_Header4.
        Call AccountReportProperty(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The material-center line is shown only for an exact "Y". Any other value leaves
        ' Lbl_Header4 as AccountReportProperty set it.
        If ReportFilters(0) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(1)
        ' The company date type chooses the date display. The accounts type uses the
        ' ConvertDateTimeFormate helper, and every other type uses a fixed dd-MM-yyyy pattern.
        If AppGlobals.Comp_CompanyDateType = AccountsDateType Then
            Lbl_Header3.Text = "From : " & ConvertDateTimeFormate(CDate(ReportFilters(2))) & " To : " & ConvertDateTimeFormate(CDate(ReportFilters(3)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        ' These three columns are always present and line up with Rowdata(0..2). The totals code
        ' never writes footer slots 0 to 2.
        MastList.Columns.Add("Item Group Name", 240, HorizontalAlignment.Left)
        MastList.Columns.Add("Hsncode", 240, HorizontalAlignment.Left)
        MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)
        ' The quantity block adds 1, 3, 1 or 1 columns for the four mode texts in (9). A mode text
        ' matching none of them adds no quantity columns, and the row code below also writes no
        ' quantity cells for it.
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
        ' The amount block always ends with an Avg Price column. In "Purchase And Purchase Return"
        ' mode it adds four columns: purchase, return, nett and average.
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
        ' Tax columns come in pairs for the two combined modes and singly for the single-type
        ' modes. Only the header text varies with the settings. The values always come from the
        ' gstsummary sums.
        If ReportFilters(8) = "Y" Then
            ' The column headers read VAT when the company uses the accounts date type. Otherwise
            ' Comp_GSTType picks between GST and TRN/TIN headers below.
            If AppGlobals.Comp_CompanyDateType = AccountsDateType Then
                If ReportFilters(9) = "Nett Purchase" Then
                    MastList.Columns.Add("Vat Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Vat Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("Vat Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Vat Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Purchase Only" Then
                    MastList.Columns.Add("Vat Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                    MastList.Columns.Add("Vat Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any Comp_GSTType other than exactly "VAT" gets GST headers.
                If AppGlobals.Comp_GSTType <> "VAT" Then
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
                Else
                    If ReportFilters(9) = "Nett Purchase" Then
                        MastList.Columns.Add("TRN/TIN Amt (Purchase)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("TRN/TIN Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        MastList.Columns.Add("TRN/TIN Amt (Purchase)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("TRN/TIN Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        MastList.Columns.Add("TRN/TIN Amt (Purchase)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        MastList.Columns.Add("TRN/TIN Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                    End If
                End If
            End If
        End If
        ' Voucher-count columns are narrower (60). With every switch on in "Purchase And Purchase
        ' Return" mode the total is 3 + 3 + 4 + 2 + 2 = 14 columns, which is exactly the size of
        ' Rowdata.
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
        ' Runs after every column has been added, so it sees the final column set for this filter
        ' combination.
        Call ShowColumnOptimise(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        ' BeginUpdate stops the ListView from redrawing while rows are added. Every exit path
        ' after this point calls EndUpdate, including the abort path in the loop.
        MastList.BeginUpdate()
        MastList.FullRowSelect = True
        ' Passes a fixed key string along with the list to the operation log helper.
        Call OperationLogReport("PurchaseOneItemAllParties", MastList)

        ' Rowdata(13) gives 14 slots, indices 0 to 13, matching the widest possible column set.
        ' One array is refilled and reused for every group.
        Dim Rowdata(13) As String
        Dim EachItem As ListViewItem
        Dim StrQry As String
        ' Selects the top-level groups (mastertype 5 with parentgrp 0) in name order. The group's
        ' unit name is looked up from the master1 row whose code equals v1. Because
        ' ReportFilters(5) is pasted in raw, it must be a valid SQL expression over master1
        ' columns.
        StrQry = "select code,(" & ReportFilters(5) & ") as Groupname,t1 as hsncode , (select name from master1 as m1  where code = master1.v1)as unit from master1 where mastertype=5 and parentgrp=0 order by Name"


        Dim ItemFld As ADODB.Recordset
        ItemFld = New ADODB.Recordset
        ' The new Recordset created above is replaced by the one that RunSqlQueryReturn returns.
        ItemFld = AppGlobals.RunSqlQueryReturn(StrQry, 1)

        Counter = 1
        Dim totpurch As Double
        Dim totReturn As Double
        Dim NetPurchqty As Double
        Dim totpurchamt As Double
        Dim totReturnamt As Double
        Dim NetPurchamt As Double
        Dim purchvats, retvats As Double
        Dim purchvch, srtnvch As Double
        Dim fldcnt As Integer
        Dim Hsncode As String = ""
        ' Each pass builds and runs one detail query for one group, then adds at most one ListView
        ' row for it.
        While ItemFld.EOF = False
            ' The abort flag is checked before each group, and the rows already added stay in the
            ' list. This method sets the flag only to True, so it must already be False on entry
            ' for any group to be processed.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Counter is used before it is incremented, so with 4 groups the bar shows 25, 50, 75
            ' and then 100 on the last group.
            PrgressBar.Value = (Counter / ItemFld.RecordCount) * 100
            Counter = Counter + 1
            ' All per-group figures are reset so that a group whose detail query returns no rows
            ' shows zeros instead of the previous group's values.
            totpurch = 0.0
            totReturn = 0.0
            NetPurchqty = 0.0
            totpurchamt = 0.0
            totReturnamt = 0.0
            NetPurchamt = 0.0
            purchvats = 0.0
            retvats = 0.0
            purchvch = 0.0
            srtnvch = 0.0
            fldcnt = 0
            Hsncode = ""
            ' A NULL t1 leaves the HSN cell blank instead of raising on assignment to a String.
            If IsDBNull(ItemFld.Fields("hsncode").Value) = False Then Hsncode = ItemFld.Fields("hsncode").Value
            ' Every column of this statement except unit is a scalar subquery that does not
            ' reference the outer alias t. Because of that, each returned row carries the same
            ' group totals. The outer FROM only decides whether any row comes back at all.
            StrQry = "select DISTINCT "
            StrQry = StrQry & "(select name from master1 where code = t.v4)as unit,"
            ' Counts distinct vouchers among the group's child items whose tran2 vchtype is 2 and
            ' whose tran1 header is also vchtype 2 and dated inside the range. This count becomes
            ' purchvch, shown under "No. of vch (Purchase)".
            StrQry = StrQry & "(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) "
            ' Both range ends are inclusive. The dates pass through FormatTextForInsert before
            ' being placed in the SQL text.
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " ) "
            ' Each subquery block closes its parentheses and sets its alias in both branches.
            ' ReportFilters(0) must therefore be exactly "Y" or "N", because any other value
            ' leaves this subquery unclosed and without an alias.
            If ReportFilters(0) = "Y" Then
                ' MasterName2Code turns the material-center name into the code list used in the IN
                ' clause. It is called again for every subquery block on every group.
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as m ) as salevch"
            End If

            ' The same distinct-voucher count for vchtype 10. It becomes srtnvch, shown under "No.
            ' of vch (Purchase Return)".
            StrQry = StrQry & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10)  "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " ) "
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as v ) as srtnvch"
            End If

            ' Sums v145 for trantype 1 rows of vchtype 2. This is read as the purchase quantity
            ' (totpurch) and made positive after reading.
            StrQry = StrQry & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where vchtype in (2)  "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as saleqty"
            End If

            ' Sums v145 for trantype 1 rows of vchtype 10. This is read as the return quantity
            ' (totReturn).
            StrQry = StrQry & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " ) "
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as srtnqty"
            End If

            ' Sums v145 over both voucher types together. The tran2 row's own vchtype is not
            ' filtered here, only the tran1 header's, so this is a signed net of whatever signs
            ' v145 carries.
            StrQry = StrQry & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (2,10) "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as nettsaleqty"
            End If

            ' Sums v3 for vchtype 2, read as the purchase amount. Unlike the quantities, amounts
            ' are not sign-flipped after reading.
            StrQry = StrQry & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2) "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as saleamt"
            End If
            ' Sums v3 for vchtype 10, read as the return amount.
            StrQry = StrQry & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as srtnamt"
            End If
            ' Only whether this combined sum is NULL is used. The nett amount itself is computed
            ' in code as purchase amount minus return amount.
            StrQry = StrQry & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where vchtype in (2,10) "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as nettsaleamt"
            End If
            ' Tax per group is the sum of IGST, CGST and SGST from gstsummary for the group's
            ' items on vchtype 2 vouchers in the range. When the material-center filter is on, the
            ' same mastercode2 condition is applied to gstsummary.
            StrQry = StrQry & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where vchtype in (2)"
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as salegstamt"
            End If
            ' The same tax sum for vchtype 10 vouchers, read as retvats.
            StrQry = StrQry & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ")  and vchtype=10 and vchcode in (select vchcode from tran1 where vchtype in (10) "
            StrQry = StrQry & " and dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            StrQry = StrQry & " )"
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(0) = "N" Then
                StrQry = StrQry & ") as srtngstamt"
            End If
            ' Limits the outer rows to the group's trantype 1 lines of vchtype 2 or 10 in the
            ' range. If none exist, no row is returned and every figure stays at its reset value
            ' of zero.
            StrQry = StrQry & " FROM tran2 as t  WHERE t.mastercode1 in (select code from master1 where parentgrp = " & ItemFld.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10) "
            StrQry = StrQry & " and t.dated >= " & FormatTextForInsert(CDate(ReportFilters(2)), 0, False) & "  and t.dated <= " & FormatTextForInsert(CDate(ReportFilters(3)), 0, False) & ""
            ' This condition has no closing alias text, unlike the subquery blocks, so it is
            ' needed only when the filter is "Y".
            If ReportFilters(0) = "Y" Then
                StrQry = StrQry & " and t.mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(1), 11, 0) & ")"
            End If

            Dim Readhsndetl As ADODB.Recordset
            Readhsndetl = New ADODB.Recordset
            ' The detail query is re-run for every group, so the number of round trips equals the
            ' number of groups.
            Readhsndetl = AppGlobals.RunSqlQueryReturn(StrQry, 1)
            ' DISTINCT on unit can produce several rows that all hold the same totals. Each row
            ' overwrites the variables, so the last row's values are kept.
            While Readhsndetl.EOF = False
                ' Voucher counts are stored in Doubles so that they can share the ConvDecimal and
                ' footer path used by the other numeric cells.
                If IsDBNull(Readhsndetl.Fields("salevch").Value) = False Then purchvch = Readhsndetl.Fields("salevch").Value Else purchvch = 0.0
                If IsDBNull(Readhsndetl.Fields("srtnvch").Value) = False Then srtnvch = Readhsndetl.Fields("srtnvch").Value Else srtnvch = 0.0
                ' Quantities are shown as magnitudes. A stored sum of -40 is displayed as 40, so a
                ' negative v145 total and a positive one of the same size look the same.
                If IsDBNull(Readhsndetl.Fields("saleqty").Value) = False Then
                    If Readhsndetl.Fields("saleqty").Value < 0 Then
                        totpurch = Readhsndetl.Fields("saleqty").Value * -1
                    Else
                        totpurch = Readhsndetl.Fields("saleqty").Value
                    End If
                Else
                    totpurch = 0.0
                End If
                If IsDBNull(Readhsndetl.Fields("srtnqty").Value) = False Then
                    If Readhsndetl.Fields("srtnqty").Value < 0 Then
                        totReturn = Readhsndetl.Fields("srtnqty").Value * -1
                    Else
                        totReturn = Readhsndetl.Fields("srtnqty").Value
                    End If
                Else
                    totReturn = 0.0
                End If
                ' The nett quantity is also made positive. A signed net of -35 therefore shows as
                ' 35, and that value is also the divisor for the Avg Price.
                If IsDBNull(Readhsndetl.Fields("nettsaleqty").Value) = False Then
                    If Readhsndetl.Fields("nettsaleqty").Value < 0 Then
                        NetPurchqty = Readhsndetl.Fields("nettsaleqty").Value * -1
                    Else
                        NetPurchqty = Readhsndetl.Fields("nettsaleqty").Value
                    End If
                Else
                    NetPurchqty = 0.0
                End If
                If IsDBNull(Readhsndetl.Fields("saleamt").Value) = False Then totpurchamt = Readhsndetl.Fields("saleamt").Value Else totpurchamt = 0.0
                If IsDBNull(Readhsndetl.Fields("srtnamt").Value) = False Then totReturnamt = Readhsndetl.Fields("srtnamt").Value Else totReturnamt = 0.0
                ' Worked case: saleamt 5000 and srtnamt 800 give NetPurchamt 4200. If nettsaleamt
                ' is NULL, meaning neither voucher type has rows, the nett amount is forced to 0.
                If IsDBNull(Readhsndetl.Fields("nettsaleamt").Value) = False Then
                    NetPurchamt = totpurchamt - totReturnamt
                Else
                    NetPurchamt = 0.0
                End If
                ' NULL tax sums, for example when there are no gstsummary rows, become 0.
                If IsDBNull(Readhsndetl.Fields("salegstamt").Value) = False Then purchvats = Readhsndetl.Fields("salegstamt").Value Else purchvats = 0.0
                If IsDBNull(Readhsndetl.Fields("srtngstamt").Value) = False Then retvats = Readhsndetl.Fields("srtngstamt").Value Else retvats = 0.0
                Readhsndetl.MoveNext()
            End While
            ' All 14 slots are blanked because Rowdata is shared across groups and the whole array
            ' is handed to the ListViewItem. Slots beyond the last column written stay empty.
            Rowdata(0) = ""
            Rowdata(1) = ""
            Rowdata(2) = ""
            Rowdata(3) = ""
            Rowdata(4) = ""
            Rowdata(5) = ""
            Rowdata(6) = ""
            Rowdata(7) = ""
            Rowdata(8) = ""
            Rowdata(9) = ""
            Rowdata(10) = ""
            Rowdata(11) = ""
            Rowdata(12) = ""
            Rowdata(13) = ""

            ' With (7) = "Y", every group is listed even when all its figures are zero. Otherwise
            ' the ElseIf below lists a group only when it has a purchase or return quantity.
            If ReportFilters(7) = "Y" Then
                ' fldcnt moves one slot per written cell, so each cell lands at the index of the
                ' column added for it in the header blocks above.
                Rowdata(fldcnt) = ItemFld.Fields("Groupname").Value
                fldcnt = fldcnt + 1
                Rowdata(fldcnt) = Hsncode
                fldcnt = fldcnt + 1
                Rowdata(fldcnt) = "" & ItemFld.Fields("unit").Value
                fldcnt = fldcnt + 1
                If ReportFilters(9) = "Nett Purchase" Then
                    ' In this branch the quantities for the two combined modes are rounded to
                    ' CurrencyDecimalPlace, while the single-type modes below round to 2 places.
                    Rowdata(fldcnt) = ConvDecimal(NetPurchqty, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Footer totals are kept as formatted strings. A blank slot is first set to 0,
                    ' and then the running value is parsed with CDbl, the cell value is added, and
                    ' the sum is rounded again. For example, "10.50" plus 2.25 becomes
                    ' ConvDecimal(12.75, 2).
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchqty, DefaultInfoSettings.CurrencyDecimalPlace)
                    fldcnt = fldcnt + 1
                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                    Rowdata(fldcnt) = ConvDecimal(totpurch, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurch, DefaultInfoSettings.CurrencyDecimalPlace)
                    fldcnt = fldcnt + 1
                    Rowdata(fldcnt) = ConvDecimal(totReturn, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturn, DefaultInfoSettings.CurrencyDecimalPlace)
                    fldcnt = fldcnt + 1
                    Rowdata(fldcnt) = ConvDecimal(NetPurchqty, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchqty, DefaultInfoSettings.CurrencyDecimalPlace)
                    fldcnt = fldcnt + 1
                ElseIf ReportFilters(9) = "Purchase Only" Then
                    ' Fixed 2-place rounding is used here instead of CurrencyDecimalPlace.
                    Rowdata(fldcnt) = ConvDecimal(totpurch, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurch, 2)
                    fldcnt = fldcnt + 1
                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                    Rowdata(fldcnt) = ConvDecimal(totReturn, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturn, 2)
                    fldcnt = fldcnt + 1
                End If
                ' The amount cells follow the same mode-to-column mapping as the amount headers,
                ' always ending with an Avg Price cell.
                If ReportFilters(6) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        Rowdata(fldcnt) = ConvDecimal(NetPurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchamt, 2)
                        fldcnt = fldcnt + 1
                        ' Avg Price is nett amount divided by nett quantity. For example, 4200 /
                        ' 40 gives 105.00, and a zero quantity gives 0.00 rather than a division
                        ' by zero.
                        If NetPurchqty <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(NetPurchamt / NetPurchqty, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            ' The footer adds each group's average to the running total. Groups
                            ' averaging 105 and 95 therefore total 200, not a weighted overall
                            ' average.
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (NetPurchamt / NetPurchqty), 2)
                            fldcnt = fldcnt + 1
                        Else
                            ' The zero cell and the zero addition still move fldcnt, so the later
                            ' tax and voucher cells keep their column positions.
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        Rowdata(fldcnt) = ConvDecimal(totpurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurchamt, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(totReturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturnamt, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(NetPurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchamt, 2)
                        fldcnt = fldcnt + 1
                        If NetPurchqty <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(NetPurchamt / NetPurchqty, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (NetPurchamt / NetPurchqty), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        Rowdata(fldcnt) = ConvDecimal(totpurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurchamt, 2)
                        fldcnt = fldcnt + 1
                        ' In Purchase Only mode the average uses purchase amount over purchase
                        ' quantity. A zero quantity falls back to 0.00.
                        If totpurch <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(totpurchamt / totpurch, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (totpurchamt / totpurch), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        Rowdata(fldcnt) = ConvDecimal(totReturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturnamt, 2)
                        fldcnt = fldcnt + 1
                        ' In return-only mode the average is return amount over return quantity.
                        If totReturn <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(totReturnamt / totReturn, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (totReturnamt / totReturn), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    End If
                End If
                ' Tax cells are written in the same count and order as the tax headers. They
                ' always hold the gstsummary sums, whichever VAT, GST or TRN/TIN header text was
                ' chosen.
                If ReportFilters(8) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvats, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(retvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + retvats, 2)
                        fldcnt = fldcnt + 1
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvats, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(retvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + retvats, 2)
                        fldcnt = fldcnt + 1
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvats, 2)
                        fldcnt = fldcnt + 1
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        Rowdata(fldcnt) = ConvDecimal(retvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + retvats, 2)
                        fldcnt = fldcnt + 1
                    End If
                End If
                ' Voucher counts go through the same 2-place formatting and footer summing as the
                ' money columns.
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvch, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        ' The final voucher cell does not advance fldcnt, because nothing after it
                        ' in the row uses the index.
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + srtnvch, 2)
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvch, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + srtnvch, 2)
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvch, 2)
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        Rowdata(fldcnt) = ConvDecimal(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + srtnvch, 2)
                    End If
                End If

                ' The row is built from the full 14-slot array, with blanks in any slots past the
                ' configured columns.
                EachItem = New ListViewItem(Rowdata)
                ' The Tag holds a report key, then filters 0 to 11, then the group name, all
                ' joined by semicolons. Split on ";", index 0 is the key, indices 1 to 12 are the
                ' filters, 13 is the group name, and 14 is empty.
                EachItem.Tag = "PurchaseItemGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & AppGlobals.MasterCode2Name(ItemFld.Fields("code").Value) & ";"
                MastList.Items.Add(EachItem)

            ElseIf totpurch <> 0 Or totReturn <> 0 Then
                ' This branch is reached only when (7) is not "Y" and the group has a non-zero
                ' purchase or return quantity. A group with amounts or tax but zero quantities is
                ' left out.
                Rowdata(fldcnt) = ItemFld.Fields("Groupname").Value
                fldcnt = fldcnt + 1
                Rowdata(fldcnt) = Hsncode
                fldcnt = fldcnt + 1
                Rowdata(fldcnt) = "" & ItemFld.Fields("unit").Value
                fldcnt = fldcnt + 1
                If ReportFilters(9) = "Nett Purchase" Then
                    ' In this branch every quantity cell uses 2-place rounding, including the two
                    ' combined modes.
                    Rowdata(fldcnt) = ConvDecimal(NetPurchqty, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchqty, 2)
                    fldcnt = fldcnt + 1
                ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                    Rowdata(fldcnt) = ConvDecimal(totpurch, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurch, 2)
                    fldcnt = fldcnt + 1
                    Rowdata(fldcnt) = ConvDecimal(totReturn, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturn, 2)
                    fldcnt = fldcnt + 1
                    Rowdata(fldcnt) = ConvDecimal(NetPurchqty, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchqty, 2)
                    fldcnt = fldcnt + 1
                ElseIf ReportFilters(9) = "Purchase Only" Then
                    Rowdata(fldcnt) = ConvDecimal(totpurch, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurch, 2)
                    fldcnt = fldcnt + 1
                ElseIf ReportFilters(9) = "Purchase Return Only" Then
                    Rowdata(fldcnt) = ConvDecimal(totReturn, 2)
                    If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                    Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturn, 2)
                    fldcnt = fldcnt + 1
                End If
                ' The amount and average cells mirror the show-all branch, including the 0.00
                ' fallback when the divisor quantity is zero.
                If ReportFilters(6) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        Rowdata(fldcnt) = ConvDecimal(NetPurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchamt, 2)
                        fldcnt = fldcnt + 1
                        ' A zero nett quantity is still possible here, for example when purchase
                        ' and return quantities cancel out in the combined sum, so the guard is
                        ' needed in this branch too.
                        If NetPurchqty <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(NetPurchamt / NetPurchqty, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (NetPurchamt / NetPurchqty), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        Rowdata(fldcnt) = ConvDecimal(totpurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurchamt, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(totReturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturnamt, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(NetPurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + NetPurchamt, 2)
                        fldcnt = fldcnt + 1
                        If NetPurchqty <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(NetPurchamt / NetPurchqty, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (NetPurchamt / NetPurchqty), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        Rowdata(fldcnt) = ConvDecimal(totpurchamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totpurchamt, 2)
                        fldcnt = fldcnt + 1
                        If totpurch <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(totpurchamt / totpurch, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (totpurchamt / totpurch), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        Rowdata(fldcnt) = ConvDecimal(totReturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + totReturnamt, 2)
                        fldcnt = fldcnt + 1
                        If totReturn <> 0 Then
                            Rowdata(fldcnt) = ConvDecimal(totReturnamt / totReturn, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + (totReturnamt / totReturn), 2)
                            fldcnt = fldcnt + 1
                        Else
                            Rowdata(fldcnt) = ConvDecimal(0.0, 2)
                            If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                            Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + 0.0, 2)
                            fldcnt = fldcnt + 1
                        End If
                    End If

                End If
                ' Tax cells use the same layout as in the show-all branch.
                If ReportFilters(8) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvats, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(retvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + retvats, 2)
                        fldcnt = fldcnt + 1
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvats, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(retvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + retvats, 2)
                        fldcnt = fldcnt + 1
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvats, 2)
                        fldcnt = fldcnt + 1
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        Rowdata(fldcnt) = ConvDecimal(retvats, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + retvats, 2)
                        fldcnt = fldcnt + 1
                    End If
                End If
                ' The voucher-count cells also follow that layout. As before, fldcnt is not
                ' advanced after the final cell.
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(9) = "Nett Purchase" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvch, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + srtnvch, 2)
                    ElseIf ReportFilters(9) = "Purchase And Purchase Return" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvch, 2)
                        fldcnt = fldcnt + 1
                        Rowdata(fldcnt) = ConvDecimal(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + srtnvch, 2)
                    ElseIf ReportFilters(9) = "Purchase Only" Then
                        Rowdata(fldcnt) = ConvDecimal(purchvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + purchvch, 2)
                    ElseIf ReportFilters(9) = "Purchase Return Only" Then
                        Rowdata(fldcnt) = ConvDecimal(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(fldcnt))) = 0 Then Throw_Total_Footer(fldcnt) = 0
                        Throw_Total_Footer(fldcnt) = ConvDecimal(CDbl(Throw_Total_Footer(fldcnt)) + srtnvch, 2)
                    End If
                End If

                ' ProcessBarTitleCaption is called only in this filtered branch, with the list,
                ' the filled Rowdata and the group code, before the row is created.
                Call ProcessBarTitleCaption(MastList, Rowdata, 0, 1, 1, 1, ItemFld.Fields("code").Value)
                EachItem = New ListViewItem(Rowdata)
                ' The Tag format is the same as in the show-all branch, so anything that reads the
                ' Tag works for rows from either branch.
                EachItem.Tag = "PurchaseItemGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & AppGlobals.MasterCode2Name(ItemFld.Fields("code").Value) & ";"
                MastList.Items.Add(EachItem)
            End If
            ' The next group is fetched only after the current group's row, if any, has been
            ' added.
            ItemFld.MoveNext()
        End While
        ' EndUpdate is paired with BeginUpdate and lets the list draw every added row at once.
        MastList.EndUpdate()
        ' Both flags are set True at the end, the same as on the early-refresh exit, marking the
        ' run as finished for the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the UI process the list redraw and the hidden progress bar before control
        ' returns.
        Application.DoEvents()
        Exit Sub

    End Sub

#End Region
#End Region

End Class
