' Builds a bill-wise salesman commission report into a ListView. It picks the columns from the
' report filters and the salesman settings, runs one query for the matching vouchers in tran1, and
' then, for each voucher, runs a second query over its tran2 lines grouped by salesman. Each
' grouped line becomes one list row. The voucher cells (date, type, number, party, quantity, bill
' amount) are filled only on the first line of a voucher, and a four-cell block follows for each
' salesman shown. Running column totals are kept as strings in Throw_Total_Footer, indexed by the
' same column number as the cell they add up. A call made while RefreshReport is checked and
' ReportReload is already True loads nothing and only marks the report finished through
' ReportOptions.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by fixed position. Item 0 is the account scope (ALL, GROUP, ONE,
    ''' SELECTED, CATEGORY), 1 the group name and 2 the account or category name. Items 3 and 4 are
    ''' the from and to dates, and 5 is a Y flag that widens the voucher types. Item 6 is Y to add a
    ''' quantity column and 7 is the quantity kind (Main, Sub, anything else). Item 8 is the voucher
    ''' kind and 9 the salesman choice (ALL or SaleMan 1 to 3). The list, labels and footer array
    ''' are changed in place for the caller.
    ''' </summary>
    Public Sub LoadSalemanBillWise1(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                                              ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Integer
        ' Both conditions must hold for the short path. ReportReload is set True whenever a report
        ' is built below, so a later call with RefreshReport ticked stops here instead of
        ' rebuilding. Every other combination of the two values clears the list and rebuilds the
        ' whole report from the database.
        If RefreshReport.Checked = True And ReportReload = True Then

            ' Marks the report as finished without loading anything. The full build sets the same
            ' two ReportOptions flags and hides the bar the same way at its end, so both paths
            ' leave ReportOptions in one state.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process its pending messages, so hiding the progress bar is
            ' painted before control goes back to the caller.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before any work is done, so the next call with RefreshReport checked takes the
            ' stop path above. Because the parameter is ByRef, the caller's own variable changes
            ' too.
            ReportReload = True
            LableHading.Text = "Bill wise Commission Report"
            ' Items and columns are both cleared because the column set depends on the filters and
            ' salesman settings of this call. Columns left over from an earlier layout would shift
            ' every cell index used below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called before any column is added. It receives all the header and footer labels and
            ' the footer total array that this method later fills by column index.
            DisplayHeaderFooterLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' SMCount decides how many four-column salesman blocks appear when all salesmen are
            ' shown, and which salesman fields the per-voucher query selects. Only the values 1, 2
            ' and 3 are handled. Any other value adds no salesman columns and turns on no salesman
            ' flag.
            Dim SMCount = AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman
            ' SMSepComm chooses where commission comes from. When it is not zero, the basis is
            ' read from tran2 (v90, v91, v92) and the amount is summed from tran2 (v93, v94, v95).
            ' When it is zero, the basis comes from the salesman's master1 record and the amount
            ' is computed as sale amount times basis over 100.
            Dim SMSepComm = AccountSettings.udtAccountSalesManConfigDet.SMSepComm

            ' The fixed columns take indexes 0 to 3. The optional quantity column is index 4,
            ' which pushes Bill Amount from index 4 to 5. The salesman blocks start right after
            ' Bill Amount. tmpColStr and Throw_Total_Footer use these same indexes, so the order
            ' of the Add calls fixes where every cell and footer total lands.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' Filter 6 equal to Y adds the quantity column. The row code later checks the same
            ' filter to decide whether cell 4 holds quantity or bill amount, so the two checks
            ' must stay in step.
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)

            ' With all salesmen shown, one block of name, sale amount, commission basis and
            ' commission amount is added per configured salesman. Example: SMCount 2 with quantity
            ' shown gives 6 fixed columns plus 8, so 14 columns with indexes 0 to 13.
            If ReportFilters.Item(9) = "ALL" Then
                If SMCount = 1 Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)

                ElseIf SMCount = 2 Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)

                    MastList.Columns.Add("SalesMan 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf SMCount = 3 Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)

                    MastList.Columns.Add("SalesMan 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)

                    MastList.Columns.Add("SalesMan 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                End If
            Else
                ' A single chosen salesman always gets exactly one four-column block, labelled
                ' with that salesman's number, whatever SMCount is. A filter 9 value other than
                ' these three adds no salesman columns.
                If ReportFilters.Item(9) = "SaleMan 1" Then
                    MastList.Columns.Add("SalesMan 1", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(9) = "SaleMan 2" Then
                    MastList.Columns.Add("SalesMan 2", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(9) = "SaleMan 3" Then
                    MastList.Columns.Add("SalesMan 3", 200, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sale Amount", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Basis", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Commission Amount", 150, HorizontalAlignment.Right)
                End If
            End If
            ' Row buffer with 21 slots, indexes 0 to 20. The widest layout uses 18 cells (6 fixed
            ' plus 3 blocks of 4), which is why the clearing code below resets slots 0 to 17. The
            ' whole array is handed to the ListViewItem constructor, one string per cell.
            Dim tmpColStr(20) As String
            ' Called after every column exists, with the report key SalemanBillWise, so it works
            ' on the full column set built above rather than a partial one.
            HideColumns("SalemanBillWise", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim SubTotalAmt As Double = 0.0
            ' Lbl_Header4 describes the account scope taken from filter 0. GROUP shows the group
            ' name from filter 1, while ONE and CATEGORY show the name from filter 2. A scope
            ' value not listed here leaves the label untouched by this method.
            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "Account Name : All Account "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "Account Group :  " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = "Account Name  :  " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header4.Text = "Account Name : Selected Account "
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Account Category  :  " & ReportFilters.Item(2)
            End If

            ' The period line uses ConvertDateToString when Comp_CompanyDateType equals
            ' DateFormatTag, and the fixed dd-MM-yyyy pattern otherwise. The same choice is made
            ' again for each voucher's date cell, so header and rows show dates alike.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = ("From : " & ConvertDateToString(CDate(ReportFilters.Item(3))) & " To : " & ConvertDateToString(CDate(ReportFilters.Item(4))))
            Else
                Lbl_Header5.Text = ("From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy"))
            End If


            Dim tmpTempCode As String = ""
            Dim SelectedItemCode As Integer = 0

            Dim conditionstring, tempselect, tmpselect As String
            ' Starting the list with -1 keeps the SQL IN list valid when no salesman voucher
            ' setting is on; the clause then reads in (-1). Example: filter 5 Y with only SMSale
            ' and SMReceipt on builds -1,9,3,14.
            Dim tempVchType As String = "-1"
            ' Filter 5 equal to Y adds a second type code beside the sale code (3 with 9) and the
            ' purchase code (10 with 2). The payment code 19 and receipt code 14 are the same
            ' either way.
            If ReportFilters.Item(5) = "Y" Then
                If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then tempVchType = tempVchType + ",9,3"
                If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then tempVchType = tempVchType + ",2,10"
                If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then tempVchType = tempVchType + ",19"
                If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then tempVchType = tempVchType + ",14"
            Else
                If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then tempVchType = tempVchType + ",9"
                If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then tempVchType = tempVchType + ",2"
                If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then tempVchType = tempVchType + ",19"
                If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then tempVchType = tempVchType + ",14"
            End If


            ' For ALL, the voucher types come from the settings list built above. For a single
            ' kind, the settings are not consulted, so a kind can be listed even when its salesman
            ' setting is off.
            If ReportFilters.Item(8) = "ALL" Then
                conditionstring = " and vchtype  in (" & tempVchType & ")  "
            Else
                ' With filter 5 Y, SALE and PURCHASE each match two type codes, the same pairs
                ' used in the settings list. RECEIPT and PAYMENT match one code each.
                If ReportFilters.Item(5) = "Y" Then

                    If ReportFilters.Item(8) = "SALE" Then

                        conditionstring = " and vchtype in(3,9) "

                    ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                        conditionstring = " and vchtype in(10,2) "
                    ElseIf ReportFilters.Item(8) = "RECEIPT" Then

                        conditionstring = " and vchtype = " & 14 & ""
                    ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                        conditionstring = " and vchtype = " & 19 & ""
                    End If
                Else
                    ' Without filter 5, each kind matches one code. A filter 8 value not named in
                    ' either branch leaves conditionstring as Nothing, which concatenates as an
                    ' empty string, so the query then has no voucher-type clause at all.
                    If ReportFilters.Item(8) = "SALE" Then


                        conditionstring = " and vchtype = " & 9 & ""

                    ElseIf ReportFilters.Item(8) = "PURCHASE" Then

                        conditionstring = " and vchtype = " & 2 & ""

                    ElseIf ReportFilters.Item(8) = "RECEIPT" Then

                        conditionstring = " and vchtype = " & 14 & ""
                    ElseIf ReportFilters.Item(8) = "PAYMENT" Then

                        conditionstring = " and vchtype = " & 19 & ""
                    End If
                End If

            End If



            ' The header query returns one row per tran1 voucher. The quantity subqueries sum
            ' v145, v146 and v147 across every tran2 line of that voucher, with no date filter,
            ' giving the main, alt and sub totals used for the quantity cell.
            tempselect = "select seriescode,dated,vchcode,vchtype,vchno,amount,v1,"
            tempselect = tempselect & "  (select sum(v145) from tran2 as t where t.vchcode=tran1.vchcode) as mainqty, "
            tempselect = tempselect & "  (select sum(v146) from tran2 as t where t.vchcode=tran1.vchcode) as altqty, "
            tempselect = tempselect & "  (select sum(v147) from tran2 as t where t.vchcode=tran1.vchcode) as subqty, "
            ' The party name is selected here too, but the party cell is later filled from the
            ' pname of the per-voucher query, which looks up the same v1 code in master1.
            tempselect = tempselect & "  (select m.name from master1 as m where m.code=tran1.v1) as pname"
            ' Any vchcode that appears in tran1 on a row with vchtype 16 and a non-zero v15 is
            ' left out of the report, whatever the type of the row being listed.
            tempselect = tempselect & " from tran1 where vchcode not in (select vchcode from tran1 where v15<>0 and vchtype=16) " & conditionstring & ""

            ' Both ends of the range are inclusive. FormatDateLiteral turns filters 3 and 4 into
            ' SQL date literals, and the per-voucher query repeats the same range against
            ' tran2.dated.
            tempselect = tempselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
            ' ONE resolves the account name in filter 2 to its code through MasterName2Code and
            ' matches v1 exactly. ALL adds no account clause, so every party passes.
            If ReportFilters.Item(0) = "ONE" Then
                tempselect = tempselect & " and v1= " & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 2, 0) & " "
            ElseIf ReportFilters.Item(0) = "ALL" Then
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' SELECTED pastes the comma list held in ReportOptions.TempSelectedAccount into
                ' the IN clause as it stands, so that list has to be filled before this scope is
                ' used.
                tempselect = tempselect & " and v1 in (" & ReportOptions.TempSelectedAccount & ") "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Dim tempSelectedGroup As String
                ' The group list from ConvertCategoryToSelectedMaster is joined straight to -1, so
                ' it has to be empty or end with a comma. Example: 12,15, becomes parentgrp in
                ' (12,15,-1), and an empty list reduces to in (-1).
                tempSelectedGroup = ConvertCategoryToSelectedMaster(CStr(ReportFilters.Item(1)), False)
                tempselect = tempselect & " and v1 in (select code from master1 where parentgrp in ( " & tempSelectedGroup & "-1) ) "

            ElseIf ReportFilters.Item(0) = "CATEGORY" Then

                ' CATEGORY resolves the category name in filter 2 to a code and keeps only the
                ' accounts that mastercategory lists under that code.
                tempselect = tempselect & " and v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 101, 0) & ") "


            End If

            ' Rows come back by date, then voucher number, then vchcode. This is the order in
            ' which list rows are added, since nothing re-sorts them afterwards.
            tempselect = tempselect & " order by dated,vchno,vchcode"

            Dim rstsearchser As ADODB.Recordset
            rstsearchser = New ADODB.Recordset
            ' rstsearchser drives the outer loop. Its RecordCount serves both as the empty check
            ' and as the divisor for the progress bar.
            rstsearchser = QueryExecutor.RunSqlQueryReturn(tempselect, 1)
            ' ProgressCounter is not declared in this method. It is reset to 1 here so the first
            ' voucher already counts as one step done.
            ProgressCounter = 1

            ' Holds the vchcode of the last grouped line handled. A line whose voucher matches it
            ' is a continuation, so the voucher cells, the quantity and the bill amount, with
            ' their footer totals, are written once per voucher.
            Dim TmpLedgVchCode As Long = -1
            ' Starts as -1 so the first salesman of the first voucher can never match it and is
            ' always written.
            Dim SMCode As String = "-1"
            ' SM1VchCode keys the second salesman block as vchcode;v85, the same way SMCode does
            ' for the first. It starts as -1 so it cannot match the first line.
            Dim SM1VchCode As String = "-1"
            ' SM2VchCode keys the third salesman block as vchcode;v86 and is only consulted when
            ' SMCount is 3.
            Dim SM2VchCode As String = "-1"

            ' The flags mark which salesman fields exist in the per-voucher result. Reading the
            ' commission and basis fields only under a True flag stops the code from asking for
            ' fields the query never selected, such as s3commamt when SMCount is 2.
            Dim SM1Flag As Boolean = False
            Dim SM2Flag As Boolean = False
            Dim SM3Flag As Boolean = False


            If SMCount = 1 Then
                SM1Flag = True
            ElseIf SMCount = 2 Then
                SM1Flag = True
                SM2Flag = True
            ElseIf SMCount = 3 Then
                SM1Flag = True
                SM2Flag = True
                SM3Flag = True
            End If


            ' ColCount is the next cell index to write. It is reset for each grouped line and
            ' advanced one cell at a time, so each branch below must move it exactly past the
            ' cells its columns occupy. Otherwise every later cell lands under the wrong header
            ' and is added to the wrong footer.
            Dim ColCount As Integer = 0
            Dim rstOPSearchDb As New ADODB.Recordset

            ' An empty result adds no rows but still reaches the closing lines that set the done
            ' flags and hide the progress bar.
            If rstsearchser.RecordCount > 0 Then

                Do While rstsearchser.EOF = False
                    ' Checked once per voucher. Leaving with Exit Sub skips the closing lines, so
                    ' the progress bar keeps its last value and stays visible. Rows already added
                    ' remain in the list and their amounts remain in the footers.
                    If ReportOptions.reportAbort = True Then Exit Sub
                    ' Progress is the share of vouchers started. Example: with 4 vouchers the bar
                    ' shows 25, 50, 75 and then 100, because ProgressCounter starts at 1 and grows
                    ' only after the value is set.
                    PrgressBar.Value = CInt((ProgressCounter / rstsearchser.RecordCount) * 100)
                    ProgressCounter = ProgressCounter + 1

                    ' Cells 0 to 17 cover every column the widest layout can have. They are
                    ' cleared again for each grouped line inside the inner loop.
                    tmpColStr(0) = ""
                    tmpColStr(1) = ""
                    tmpColStr(2) = ""
                    tmpColStr(3) = ""
                    tmpColStr(4) = ""
                    tmpColStr(5) = ""
                    tmpColStr(6) = ""
                    tmpColStr(7) = ""
                    tmpColStr(8) = ""
                    tmpColStr(9) = ""
                    tmpColStr(10) = ""
                    tmpColStr(11) = ""
                    tmpColStr(12) = ""
                    tmpColStr(13) = ""
                    tmpColStr(14) = ""
                    tmpColStr(15) = ""
                    tmpColStr(16) = ""
                    tmpColStr(17) = ""
                    SubTotalAmt = 0


                    ' Chooses the per-voucher query. Each variant reads only this voucher's tran2
                    ' lines (same vchcode and vchtype, same date range as the header). It groups
                    ' them by the salesman code columns and v151, so one result row means one
                    ' salesman combination at one v151 value.
                    If SMSepComm <> 0 Then
                        If ReportFilters.Item(9) = "ALL" Then
                            If SMCount = 1 Then
                                ' SMCount 1 groups by the first salesman code v84, its tran2 basis
                                ' v90 and v151. The sale amount shown for the salesman is the
                                ' grouped v151 value itself, not a sum of it.
                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "   vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                ' Because v151 is grouped rather than summed, two lines of one
                                ' voucher with the same salesman and basis but different v151
                                ' values produce two list rows. Lines that share all three values
                                ' merge into one row, with v45 and v93 summed.
                                tmpselect = tmpselect & " group by v84,v90,v151"


                            ElseIf SMCount = 2 Then

                                ' With two salesmen, v84, v90 and v93 feed the first block and
                                ' v85, v91 and v94 feed the second. Both s1saleamt and s2saleamt
                                ' are the same v151 value, so each salesman is shown against the
                                ' same grouped amount.
                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,v151 as s2saleamt,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "   vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v85,v90,v91,v151"

                            ElseIf SMCount = 3 Then
                                ' Three salesmen add v86, v92 and v95 for the third block. The
                                ' group by list grows to all three codes and all three bases.
                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,v151 as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,v151 as s3saleamt,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,sum(v95) as s3commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "   vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v85,v86,v90,v91,v92,v151"
                            End If

                        Else

                            ' A single chosen salesman selects only that salesman's name, code,
                            ' basis and commission sum. The fields carry the s1, s2 or s3 names
                            ' that the row code reads for that choice.
                            If ReportFilters.Item(9) = "SaleMan 1" Then
                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v90,v151"

                            ElseIf ReportFilters.Item(9) = "SaleMan 2" Then


                                tmpselect = "select sum(v45) as taxableval,v151 as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,v91,sum(v94) as s2commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v85,v91,v151"

                            ElseIf ReportFilters.Item(9) = "SaleMan 3" Then


                                tmpselect = "select sum(v45) as taxableval,v151 as s3saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,v92,sum(v95) as s3commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v86,v92,v151"
                            End If

                        End If

                    Else
                        ' With SMSepComm zero, tran2 holds no basis. Each basis is read from the
                        ' master1 row of mastertype 19 whose code is the salesman code, under the
                        ' same alias (v90, v91, v92), so the row code reads it the same way.
                        ' Groups are by salesman code and v151 only.
                        If ReportFilters.Item(9) = "ALL" Then

                            If SMCount = 1 Then
                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                ' sum(v93) is still selected here, but in this mode the commission
                                ' cell is computed from the basis and the sale amount instead of
                                ' using the sum.
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "   vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v151"


                            ElseIf SMCount = 2 Then

                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,v151 as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v85,v151"


                            ElseIf SMCount = 3 Then
                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,v151 as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,v151 as s3saleamt,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,sum(v95) as s3commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v85,v86,v151"
                            End If

                        Else

                            ' The single-salesman queries in this mode mirror the SMSepComm
                            ' variants, except that the basis is looked up from the salesman's
                            ' master1 row.
                            If ReportFilters.Item(9) = "SaleMan 1" Then


                                tmpselect = "select sum(v45) as taxableval,v151 as s1saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v84) as s1name,v84,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v84) as v90,sum(v93) as s1commamt"
                                tmpselect = tmpselect & " from tran2 where "
                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v84,v151"

                            ElseIf ReportFilters.Item(9) = "SaleMan 2" Then


                                tmpselect = "select sum(v45) as taxableval,v151 as s2saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v85) as s2name,v85,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v85) as v91,sum(v94) as s2commamt"
                                tmpselect = tmpselect & " from tran2 where "

                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v85,v151"


                            ElseIf ReportFilters.Item(9) = "SaleMan 3" Then


                                tmpselect = "select sum(v45) as taxableval,v151 as s3saleamt,sum(v145) as mainqty,sum(v146) as altqty,sum(147) as subqty,(select m.name from master1 as m where m.code=" & rstsearchser.Fields("v1").Value & ") as pname"
                                tmpselect = tmpselect & ",(select m1.name from master1 as m1 where m1.code=tran2.v86) as s3name,v86,(select v1 from master1 as m where m.mastertype=19 and m.code=tran2.v86) as v92,sum(v95) as s3commamt"
                                tmpselect = tmpselect & " from tran2 where "

                                tmpselect = tmpselect & "  vchcode=" & rstsearchser.Fields("vchcode").Value & " and vchtype=" & rstsearchser.Fields("vchtype").Value & " "
                                tmpselect = tmpselect & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & ""
                                tmpselect = tmpselect & " group by v86,v151"

                            End If
                        End If

                    End If



                    ' Reset per voucher. Inside each grouped line it is set again to 4 or 5 before
                    ' any cell is written, so no index carries over from one row to the next.
                    ColCount = 0
                    ' One query per voucher, issued inside the outer loop, so a report over N
                    ' vouchers runs up to N + 1 queries in all.
                    rstOPSearchDb = QueryExecutor.RunSqlQueryReturn(tmpselect, 1)

                    ' A voucher with no tran2 lines in the date range yields no grouped rows. It
                    ' then adds nothing to the list or to the footers, not even its bill amount,
                    ' which is only written inside the inner loop.
                    If rstOPSearchDb.RecordCount > 0 Then

                        Do While rstOPSearchDb.EOF = False

                            ' Cleared per grouped line so a continuation row does not repeat cells
                            ' left from the previous line of the same voucher.
                            tmpColStr(0) = ""
                            tmpColStr(1) = ""
                            tmpColStr(2) = ""
                            tmpColStr(3) = ""
                            tmpColStr(4) = ""
                            tmpColStr(5) = ""
                            tmpColStr(6) = ""
                            tmpColStr(7) = ""
                            tmpColStr(8) = ""
                            tmpColStr(9) = ""
                            tmpColStr(10) = ""
                            tmpColStr(11) = ""
                            tmpColStr(12) = ""
                            tmpColStr(13) = ""
                            tmpColStr(14) = ""
                            tmpColStr(15) = ""
                            tmpColStr(16) = ""
                            tmpColStr(17) = ""
                            ' Commission amounts default to 0 and bases to the text 0 on each
                            ' line. A salesman whose field is null or not read therefore shows 0%,
                            ' and a computed commission of 0.
                            Dim tmpmaincommamt As Double = 0.0
                            Dim tmpsub1commamt As Double = 0.0
                            Dim tmpsub2commamt As Double = 0.0
                            Dim tmpcommbasis As String = 0
                            Dim tmpsub1commbasis As String = 0
                            Dim tmpsub2commbasis As String = 0

                            SubTotalAmt = 0



                            ' The first grouped line of a voucher gets the voucher cells. Every
                            ' later line of the same voucher takes the Else branch and leaves
                            ' those cells blank.
                            If TmpLedgVchCode <> rstsearchser.Fields("vchcode").Value Then

                                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                    tmpColStr(0) = ConvertDateToString(CDate(rstsearchser.Fields("dated").Value))
                                Else

                                    tmpColStr(0) = Format(rstsearchser.Fields("dated").Value, "dd-MM-yyyy")
                                End If

                                ' Vchtype2ShortName turns the numeric vchtype into the text shown
                                ' in the Type column, and the voucher number is trimmed of
                                ' padding.
                                tmpColStr(1) = MasterData.Vchtype2ShortName(rstsearchser.Fields("vchtype").Value)
                                tmpColStr(2) = Trim(rstsearchser.Fields("vchno").Value)
                                ' A null party name leaves cell 3 empty. The row is still added,
                                ' because its other voucher cells are filled.
                                If IsDBNull(rstOPSearchDb.Fields("pname").Value) = False Then
                                    tmpColStr(3) = rstOPSearchDb.Fields("pname").Value
                                End If
                                ' Quantity uses the voucher totals from the header query, so it is
                                ' written and added to the footer once per voucher, not once per
                                ' salesman line.
                                If ReportFilters.Item(6) = "Y" Then
                                    If ReportFilters.Item(7) = "Main" Then
                                        ' Vouchers of type 3 or 10 always have their quantity sign
                                        ' flipped. Example: a mainqty of -12 shows 12 and adds 12
                                        ' to the footer, while a mainqty of 12 would show and add
                                        ' -12.
                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("mainqty").Value * -1), InventorySettings.QtyDecimal)
                                            ' An empty footer slot is seeded with 0 so the running
                                            ' total can take part in the addition. The addition
                                            ' converts the stored string back to a number before
                                            ' adding the new value.
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                Throw_Total_Footer(4) = 0
                                            End If
                                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("mainqty").Value * -1), 2)
                                        Else
                                            ' For any other type, the shown quantity is the
                                            ' absolute value: a positive total is kept and a zero
                                            ' or negative one is negated. Example: 8 stays 8 and
                                            ' -8 becomes 8.
                                            If rstsearchser.Fields("mainqty").Value > 0 Then
                                                tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("mainqty").Value), InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                    Throw_Total_Footer(4) = 0
                                                End If
                                                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("mainqty").Value), 2)
                                            Else
                                                tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("mainqty").Value * -1), InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                    Throw_Total_Footer(4) = 0
                                                End If
                                                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("mainqty").Value * -1), 2)
                                            End If
                                        End If

                                    ElseIf ReportFilters.Item(7) = "Sub" Then
                                        ' Sub mirrors Main, using the v147 total (subqty) in place
                                        ' of the v145 total.
                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("subqty").Value * -1), InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                Throw_Total_Footer(4) = 0
                                            End If
                                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("subqty").Value * -1), 2)
                                        Else
                                            If rstsearchser.Fields("subqty").Value > 0 Then
                                                tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("subqty").Value), InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                    Throw_Total_Footer(4) = 0
                                                End If
                                                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("subqty").Value), 2)
                                            Else
                                                tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("subqty").Value * -1), InventorySettings.QtyDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                    Throw_Total_Footer(4) = 0
                                                End If
                                                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("subqty").Value * -1), 2)
                                            End If
                                        End If

                                    Else
                                        ' Any filter 7 value other than Main or Sub uses the v146
                                        ' total (altqty), with the same sign rules as Main.
                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("altqty").Value * -1), InventorySettings.QtyDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                Throw_Total_Footer(4) = 0
                                            End If
                                            Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("altqty").Value * -1), 2)
                                        Else
                                            If rstsearchser.Fields("altqty").Value > 0 Then
                                                tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("altqty").Value), InventorySettings.QtyDecimal)

                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                    Throw_Total_Footer(4) = 0
                                                End If
                                                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("altqty").Value), 2)
                                            Else
                                                tmpColStr(4) = FormatingDecimal(CStr(rstsearchser.Fields("altqty").Value * -1), InventorySettings.QtyDecimal)

                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                                    Throw_Total_Footer(4) = 0
                                                End If
                                                Throw_Total_Footer(4) = FormatAmount(Throw_Total_Footer(4) + CDbl(rstsearchser.Fields("altqty").Value * -1), 2)
                                            End If
                                        End If
                                    End If
                                    ' After the quantity cell the bill amount goes to index 5;
                                    ' without it, index 4. The blank branch below sets the same
                                    ' indexes, so the salesman blocks line up in both cases.
                                    ColCount = 5
                                Else
                                    ColCount = 4
                                End If
                                ' Bill amount follows only part of the quantity sign rule. Types 3
                                ' and 10 are negated, and every other type is shown as stored,
                                ' negative or not.
                                If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                    tmpColStr(ColCount) = FormatAmount((rstsearchser.Fields("amount").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                        Throw_Total_Footer(ColCount) = 0
                                    End If

                                    ' Running footer total for the bill column. Example: an empty
                                    ' slot, then bills of 1500 and 250, make the slot 0, then
                                    ' 1500, then 1750, rewritten through FormatAmount each time.
                                    Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstsearchser.Fields("amount").Value * -1), 2)
                                Else

                                    tmpColStr(ColCount) = FormatAmount(rstsearchser.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                        Throw_Total_Footer(ColCount) = 0
                                    End If

                                    Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstsearchser.Fields("amount").Value), 2)
                                End If
                                ' ColCount now points at the first cell of the first salesman
                                ' block.
                                ColCount = ColCount + 1

                            Else

                                ' Continuation line: the voucher cells stay empty and nothing is
                                ' added to the quantity or bill footers.
                                tmpColStr(0) = ""
                                tmpColStr(1) = ""
                                tmpColStr(2) = ""
                                tmpColStr(3) = ""


                                If ReportFilters.Item(6) = "Y" Then
                                    tmpColStr(4) = ""
                                    ColCount = 5
                                Else
                                    ColCount = 4
                                End If

                                tmpColStr(ColCount) = ""

                                ColCount = ColCount + 1
                            End If

                            ' Updated after every grouped line, so the test above compares against
                            ' the voucher of the line just handled. All lines of one voucher come
                            ' from one inner loop, so only the first of them differs from it.
                            TmpLedgVchCode = rstsearchser.Fields("vchcode").Value

                            If IsDBNull(rstsearchser.Fields("amount").Value) = False Then
                                SubTotalAmt = rstsearchser.Fields("amount").Value
                            End If


                            ' Commission sums are read first and kept in the three locals, each
                            ' passed through FormatAmount. A null sum leaves that local at 0.
                            If ReportFilters.Item(9) = "ALL" Then
                                If SM1Flag = True Then

                                    If IsDBNull(rstOPSearchDb.Fields("s1commamt").Value) = False Then
                                        tmpmaincommamt = FormatAmount(rstOPSearchDb.Fields("s1commamt").Value, 2)
                                    End If


                                End If
                                If SM2Flag = True Then

                                    If IsDBNull(rstOPSearchDb.Fields("s2commamt").Value) = False Then
                                        tmpsub1commamt = FormatAmount(rstOPSearchDb.Fields("s2commamt").Value, 2)
                                    End If


                                End If
                                If SM3Flag = True Then

                                    If IsDBNull(rstOPSearchDb.Fields("s3commamt").Value) = False Then
                                        tmpsub2commamt = FormatAmount(rstOPSearchDb.Fields("s3commamt").Value, 2)
                                    End If


                                End If
                            Else


                                ' In single-salesman mode only the chosen salesman's sum is read,
                                ' and only when SMCount turns that salesman on. Example: SMCount 1
                                ' with SaleMan 3 chosen leaves tmpsub2commamt at 0.
                                If ReportFilters.Item(9) = "SaleMan 1" Then
                                    If SM1Flag = True Then

                                        If IsDBNull(rstOPSearchDb.Fields("s1commamt").Value) = False Then
                                            tmpmaincommamt = FormatAmount(rstOPSearchDb.Fields("s1commamt").Value, 2)
                                        End If


                                    End If
                                ElseIf ReportFilters.Item(9) = "SaleMan 2" Then
                                    If SM2Flag = True Then

                                        If IsDBNull(rstOPSearchDb.Fields("s2commamt").Value) = False Then
                                            tmpsub1commamt = FormatAmount(rstOPSearchDb.Fields("s2commamt").Value, 2)
                                        End If


                                    End If
                                ElseIf ReportFilters.Item(9) = "SaleMan 3" Then
                                    If SM3Flag = True Then

                                        If IsDBNull(rstOPSearchDb.Fields("s3commamt").Value) = False Then
                                            tmpsub2commamt = FormatAmount(rstOPSearchDb.Fields("s3commamt").Value, 2)
                                        End If


                                    End If
                                End If
                            End If


                            ' Bases are read the same way into three text locals, under the same
                            ' flag rules. Each is later written with a percent sign and divided by
                            ' 100 when commission is computed.
                            If ReportFilters.Item(9) = "ALL" Then

                                If SM1Flag = True Then

                                    If IsDBNull(rstOPSearchDb.Fields("v90").Value) = False Then
                                        tmpcommbasis = rstOPSearchDb.Fields("v90").Value
                                    End If

                                End If
                                If SM2Flag = True Then

                                    If IsDBNull(rstOPSearchDb.Fields("v91").Value) = False Then
                                        tmpsub1commbasis = rstOPSearchDb.Fields("v91").Value
                                    End If

                                End If
                                If SM3Flag = True Then

                                    If IsDBNull(rstOPSearchDb.Fields("v92").Value) = False Then
                                        tmpsub2commbasis = rstOPSearchDb.Fields("v92").Value
                                    End If

                                End If
                            Else


                                If ReportFilters.Item(9) = "SaleMan 1" Then
                                    If SM1Flag = True Then

                                        If IsDBNull(rstOPSearchDb.Fields("v90").Value) = False Then
                                            tmpcommbasis = rstOPSearchDb.Fields("v90").Value
                                        End If

                                    End If
                                ElseIf ReportFilters.Item(9) = "SaleMan 2" Then
                                    If SM2Flag = True Then

                                        If IsDBNull(rstOPSearchDb.Fields("v91").Value) = False Then
                                            tmpsub1commbasis = rstOPSearchDb.Fields("v91").Value
                                        End If

                                    End If
                                ElseIf ReportFilters.Item(9) = "SaleMan 3" Then
                                    If SM3Flag = True Then

                                        If IsDBNull(rstOPSearchDb.Fields("v92").Value) = False Then
                                            tmpsub2commbasis = rstOPSearchDb.Fields("v92").Value
                                        End If

                                    End If
                                End If
                            End If

                            ' Salesman cells for all salesmen start at ColCount. With one salesman
                            ' there is no repeat check: every grouped line writes the full block
                            ' and adds to its footers.
                            If ReportFilters.Item(9) = "ALL" Then
                                If SMCount = 1 Then

                                    If IsDBNull(rstOPSearchDb.Fields("s1name").Value) = False Then
                                        tmpColStr(ColCount) = rstOPSearchDb.Fields("s1name").Value
                                    End If
                                    ColCount = ColCount + 1
                                    ' Type 3 or 10 negates the sale amount and any computed
                                    ' commission, matching the sign of the bill amount.
                                    If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * -1), 2)
                                        ColCount = ColCount + 1
                                        ' The basis cell is the basis text followed by %, so a
                                        ' basis of 5 shows as 5%.
                                        tmpColStr(ColCount) = tmpcommbasis & "%"
                                        ColCount = ColCount + 1
                                        ' When SMSepComm is not zero, the tran2 commission sum is
                                        ' shown as read, without the sign flip. When it is zero,
                                        ' the commission is computed below.
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                        Else
                                            ' Computed commission is sale amount times basis over
                                            ' 100, negated for these types. Example: s1saleamt
                                            ' 2000 with basis 5 gives 2000 times 0.05, which is
                                            ' 100, shown as -100.
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                        End If
                                        ColCount = ColCount + 1
                                    Else
                                        ' Other types show the sale amount and commission with
                                        ' their stored sign, so the same 2000 at 5% shows 100.
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpcommbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                        End If

                                        ColCount = ColCount + 1
                                    End If

                                ElseIf SMCount = 2 Then

                                    ' SMCode keys the last salesman-1 block written, built by
                                    ' joining vchcode, a semicolon and v84 as text. For example,
                                    ' vchcode 40 with v84 7 gives 40;7. While the next detail row of the same
                                    ' voucher has the same first salesman, his four cells are left
                                    ' blank and his amounts are not added to the footer again.
                                    If SMCode <> rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v84").Value Then

                                        If IsDBNull(rstOPSearchDb.Fields("s1name").Value) = False Then
                                            tmpColStr(ColCount) = rstOPSearchDb.Fields("s1name").Value
                                        End If

                                        ColCount = ColCount + 1

                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * -1), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpcommbasis & "%"
                                            ColCount = ColCount + 1


                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                            End If
                                            ColCount = ColCount + 1
                                        Else
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)

                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpcommbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                            End If

                                            ColCount = ColCount + 1
                                        End If

                                    Else

                                        ' Repeat of the same first salesman for this voucher. Four
                                        ' blank cells keep the following blocks at their column
                                        ' indexes.
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                    ' The key is updated even after a blank block, so it always
                                    ' holds the last line's voucher and first salesman code.
                                    SMCode = rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v84").Value

                                    ' Second salesman block, with the same repeat rule as the
                                    ' first, keyed by vchcode;v85. The two keys are checked
                                    ' separately, so one line can blank salesman 1 and still show
                                    ' salesman 2. Example: lines (v84 7, v85 8) and (v84 7, v85 9)
                                    ' give a second row holding only the salesman 2 block.
                                    If SM1VchCode <> rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v85").Value Then

                                        If IsDBNull(rstOPSearchDb.Fields("s2name").Value) = False Then
                                            tmpColStr(ColCount) = rstOPSearchDb.Fields("s2name").Value
                                        End If
                                        ColCount = ColCount + 1

                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * -1), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpsub1commbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                ' The second salesman's separate commission is taken
                                                ' straight from the s2commamt field rather than from
                                                ' tmpsub1commamt, and is formatted with the currency
                                                ' decimal setting.
                                                tmpColStr(ColCount) = FormatAmount(rstOPSearchDb.Fields("s2commamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2commamt").Value), 2)

                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100) * -1), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100) * -1), 2)
                                            End If
                                            ColCount = ColCount + 1

                                        Else
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpsub1commbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2commamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2commamt").Value), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)), 2)
                                            End If
                                            ColCount = ColCount + 1
                                        End If
                                    Else
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If

                                    SM1VchCode = rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v85").Value


                                ElseIf SMCount = 3 Then

                                    ' Three salesmen repeat the two-salesman logic and add a third
                                    ' block keyed by SM2VchCode.
                                    If SMCode <> rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v84").Value Then

                                        If IsDBNull(rstOPSearchDb.Fields("s1name").Value) = False Then
                                            tmpColStr(ColCount) = rstOPSearchDb.Fields("s1name").Value
                                        End If

                                        ColCount = ColCount + 1

                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * -1), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpcommbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                            End If
                                            ColCount = ColCount + 1
                                        Else
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value), 2)

                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpcommbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)

                                            End If
                                            ColCount = ColCount + 1
                                        End If

                                    Else

                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                    SMCode = rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v84").Value

                                    If SM1VchCode <> rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v85").Value Then

                                        If IsDBNull(rstOPSearchDb.Fields("s2name").Value) = False Then
                                            tmpColStr(ColCount) = rstOPSearchDb.Fields("s2name").Value
                                        End If
                                        ColCount = ColCount + 1

                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * -1), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpsub1commbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(rstOPSearchDb.Fields("s2commamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2commamt").Value), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100) * -1), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100) * -1), 2)
                                            End If
                                            ColCount = ColCount + 1

                                        Else
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpsub1commbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2commamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2commamt").Value), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)), 2)
                                            End If
                                            ColCount = ColCount + 1
                                        End If

                                    Else
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                    SM1VchCode = rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v85").Value

                                    ' Third salesman block, keyed by vchcode;v86 with the same
                                    ' repeat rule. Its separate commission comes from
                                    ' tmpsub2commamt.
                                    If SM2VchCode <> rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v86").Value Then

                                        If IsDBNull(rstOPSearchDb.Fields("s3name").Value) = False Then
                                            tmpColStr(ColCount) = rstOPSearchDb.Fields("s3name").Value
                                        End If
                                        ColCount = ColCount + 1

                                        If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s3saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value * -1), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpsub2commbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(tmpsub2commamt, DefaultInfoSettings.CurrencyDecimalPlace)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpsub2commamt), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100) * -1), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100) * -1), 2)
                                            End If
                                            ColCount = ColCount + 1
                                        Else
                                            tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s3saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value), 2)
                                            ColCount = ColCount + 1
                                            tmpColStr(ColCount) = tmpsub2commbasis & "%"
                                            ColCount = ColCount + 1
                                            If SMSepComm <> 0 Then
                                                tmpColStr(ColCount) = FormatAmount(tmpsub2commamt, DefaultInfoSettings.CurrencyDecimalPlace)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpsub2commamt), 2)
                                            Else
                                                tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100)), 2)
                                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                    Throw_Total_Footer(ColCount) = 0
                                                End If
                                                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100)), 2)
                                            End If
                                            ColCount = ColCount + 1
                                        End If

                                    Else
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                    SM2VchCode = rstsearchser.Fields("vchcode").Value & ";" & rstOPSearchDb.Fields("v86").Value

                                End If
                            Else
                                ' Single salesman chosen: one block, written on every grouped line
                                ' with no repeat check, since the query groups by that salesman
                                ' alone.
                                If ReportFilters.Item(9) = "SaleMan 1" Then
                                    If IsDBNull(rstOPSearchDb.Fields("s1name").Value) = False Then
                                        tmpColStr(ColCount) = rstOPSearchDb.Fields("s1name").Value
                                    End If
                                    ColCount = ColCount + 1

                                    If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * -1), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpcommbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100) * -1), 2)
                                        End If
                                        ColCount = ColCount + 1
                                    Else
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s1saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpcommbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(tmpmaincommamt, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpmaincommamt), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s1saleamt").Value * (tmpcommbasis / 100)), 2)
                                        End If
                                        ColCount = ColCount + 1
                                    End If


                                ElseIf ReportFilters.Item(9) = "SaleMan 2" Then
                                    ' SaleMan 2 uses s2saleamt and tmpsub1commbasis, and takes the
                                    ' separate commission directly from the s2commamt field.
                                    If IsDBNull(rstOPSearchDb.Fields("s2name").Value) = False Then
                                        tmpColStr(ColCount) = rstOPSearchDb.Fields("s2name").Value
                                    End If
                                    ColCount = ColCount + 1

                                    If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * -1), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpsub1commbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(rstOPSearchDb.Fields("s2commamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2commamt").Value), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100) * -1), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)) * -1, 2)
                                        End If
                                        ColCount = ColCount + 1
                                    Else
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s2saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpsub1commbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(rstOPSearchDb.Fields("s2commamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2commamt").Value), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s2saleamt").Value * (tmpsub1commbasis / 100)), 2)
                                        End If
                                        ColCount = ColCount + 1
                                    End If


                                ElseIf ReportFilters.Item(9) = "SaleMan 3" Then
                                    ' SaleMan 3 uses s3saleamt, tmpsub2commbasis and
                                    ' tmpsub2commamt. The last stays 0 unless SMCount is 3,
                                    ' because SM3Flag gates its read.
                                    If IsDBNull(rstOPSearchDb.Fields("s3name").Value) = False Then
                                        tmpColStr(ColCount) = rstOPSearchDb.Fields("s3name").Value
                                    End If
                                    ColCount = ColCount + 1

                                    If rstsearchser.Fields("vchtype").Value = 3 Or rstsearchser.Fields("vchtype").Value = 10 Then
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s3saleamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value * -1), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpsub2commbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(tmpsub2commamt, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpsub2commamt), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100) * -1), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100) * -1), 2)
                                        End If
                                        ColCount = ColCount + 1
                                    Else
                                        tmpColStr(ColCount) = FormatAmount((rstOPSearchDb.Fields("s3saleamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                            Throw_Total_Footer(ColCount) = 0
                                        End If
                                        Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value), 2)
                                        ColCount = ColCount + 1
                                        tmpColStr(ColCount) = tmpsub2commbasis & "%"
                                        ColCount = ColCount + 1
                                        If SMSepComm <> 0 Then
                                            tmpColStr(ColCount) = FormatAmount(tmpsub2commamt, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(tmpsub2commamt), 2)
                                        Else
                                            tmpColStr(ColCount) = FormatAmount(CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100)), 2)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then
                                                Throw_Total_Footer(ColCount) = 0
                                            End If
                                            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(rstOPSearchDb.Fields("s3saleamt").Value * (tmpsub2commbasis / 100)), 2)
                                        End If
                                        ColCount = ColCount + 1
                                    End If
                                End If
                            End If


                            ' Counts non-blank cells among the visible columns. A line where every
                            ' cell is blank, such as a continuation line that repeats all its
                            ' salesmen, is not added to the list.
                            Dim TmpColcount As Integer = 0

                            For i = 0 To MastList.Columns.Count - 1

                                If Len(Trim(tmpColStr(i))) > 0 Then

                                    TmpColcount = TmpColcount + 1

                                End If
                            Next

                            If TmpColcount > 0 Then
                                ' The item is built from the whole buffer, so cell i lands in
                                ' column i.
                                Dim itmx As New ListViewItem(tmpColStr)
                                ' Tag keeps vchcode, vchtype and seriescode joined by semicolons
                                ' with a trailing one, for example 40;9;2;. It is set on every row
                                ' of the voucher, including continuation rows.
                                itmx.Tag = rstsearchser.Fields("vchcode").Value & ";" & rstsearchser.Fields("vchtype").Value & ";" & rstsearchser.Fields("seriescode").Value & ";"
                                MastList.Items.Add(itmx)
                            End If


                            ' Advances the inner result. The outer row stays on the same voucher
                            ' until the inner loop ends, so its fields remain readable for every
                            ' grouped line.
                            rstOPSearchDb.MoveNext()
                        Loop
                    End If
                    rstsearchser.MoveNext()
                Loop
            End If

            ' Normal end of a build: the same flags, hide and DoEvents as the stop path at the
            ' top.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        End If
    End Sub


End Class
