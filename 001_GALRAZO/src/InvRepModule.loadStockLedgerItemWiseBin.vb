' Builds a bin-wise item movement report in a ListView. From a positional filter list it sets up
' the columns and header labels, sums an opening quantity and value for the chosen bin, then lists
' each movement row with In/Out quantities, a running balance and an optional value. The filter
' ArrayList drives everything by index: 0 and 1 are the from and to dates, 2 is the bin name, and
' 3 is the item scope keyword, with 4 and 5 holding its group or item/category name. Indexes 7 to
' 9 switch on the main, alt and sub quantity columns, and 10 switches on the value column. Column
' totals go into Throw_Total_Footer at the same index as the ListView column they belong to. Both
' branches end by setting the shared AppGlobals.reportAbort and tmpentercnt flags and hiding the
' progress bar.
Partial Public Class InvRepModule

    Public Sub loadStockLedgerItemWiseBin(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim MasterCounter As Long

        Dim sqlstmt As String
        Dim tmprs As ADODB.Recordset
        Dim i As Integer
        Dim Balance As Double
        Dim BalQty As Double
        Dim tmpUnitName As Object


        ' With RefreshReport checked and ReportReload already True, nothing is queried or redrawn;
        ' the call only sets the end-of-report flags and hides the progress bar, so the list keeps
        ' its current rows.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True

            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        Else

            ' ReportReload is ByRef, so the caller sees it as True after a rebuild, and a later
            ' call with RefreshReport checked takes the branch above instead of reloading.
            ReportReload = True
            LableHading.Text = "Bin Wise Item Movement Report"

            MastList.Items.Clear()
            MastList.Columns.Clear()

            MastList.Refresh()

            Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

            ' Quantity columns are added as Main, Alt, Sub for In, then the same three for Out.
            ' The row loop fills cells with a moving index in exactly this order, so any column
            ' added, removed or reordered here must be changed there too, or values land under the
            ' wrong header.
            If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Main Qty In", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Alt Qty In", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Sub Qty In", 150, HorizontalAlignment.Right)

            If ReportFilters.Item(7) = "Y" Then MastList.Columns.Add("Main Qty Out", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(8) = "Y" Then MastList.Columns.Add("Alt Qty Out", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Sub Qty Out", 150, HorizontalAlignment.Right)

            MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)

            If ReportFilters.Item(10) = "Y" Then MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' An unrecognised scope keyword leaves Lbl_Header2 empty, and the two queries below
            ' then add no item filter, the same as "ALL".
            If ReportFilters.Item(3) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(4)
            ElseIf ReportFilters.Item(3) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(5)
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters.Item(3) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(5)
            End If

            Lbl_Header4.Text = "Bin Name : " & ReportFilters.Item(2)

            ' Only the AD company date type goes through ToCompanyDate; any other type shows the
            ' raw filter dates as dd-MM-yyyy, and the row dates below follow the same rule.
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                Lbl_Header3.Text = "From : " & ToCompanyDate(ReportFilters.Item(0)) & " To : " & ToCompanyDate(ReportFilters.Item(1))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            End If

            Dim SQLJW As String
            ' SQLJW is the vchtype exclusion shared by both queries. When the job work transfer
            ' setting is on, type 39 stays out of the exclusion list, so those rows appear in the
            ' movement list.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                SQLJW = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                SQLJW = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            Dim Opval As Double = 0
            Dim Opqty1 As Double = 0
            ' The opening figures are the sums of v1 and v4 over all bin rows dated up to and
            ' including the from date. The fixed type list in this WHERE clause always excludes
            ' 39, and the SQLJW clause appended below adds the setting-dependent list on top of
            ' it.
            sqlstmt = "SELECT     sum(v1) as  Opqty ,sum(v4) as Opbal from masterbinitem as t2   "
            sqlstmt += "   WHERE  t2.dated <= " & SqlDate(CDate(ReportFilters.Item(0)), 0, False) & " and vchtype not in(12,13,26,27,30,31,32,39,36) and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "

            ' This scope filter is repeated word for word on the movement query, so the opening
            ' and the movements cover the same items; a change to one block needs the same change
            ' in the other.
            If ReportFilters.Item(3) = "ALL" Then

                sqlstmt = sqlstmt & ""

            ElseIf ReportFilters.Item(3) = "GROUP" Then

                sqlstmt = sqlstmt & " and  t2.mastercode in (select code from master1 where parentgrp in (" & GroupCodeList(ReportFilters.Item(4)) & "-1))"

            ElseIf ReportFilters.Item(3) = "ONE" Then

                sqlstmt = sqlstmt & " and t2.mastercode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0) & " "

            ElseIf ReportFilters.Item(3) = "SELECTED" Then

                sqlstmt = sqlstmt & " and t2.mastercode in ( " & AppGlobals.TempSelectedItem & ") "

            ElseIf ReportFilters.Item(3) = "CATEGORY" Then

                sqlstmt = sqlstmt & " and t2.mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 121, 0) & ")"
            End If

            ' The bin name from filter 2 is turned into a code with MasterName2Code and matched
            ' against mastercode2, which limits the opening to that one bin.
            sqlstmt = sqlstmt & " and t2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0)
            sqlstmt = sqlstmt & " and t2." & SQLJW

            tmprs = New ADODB.Recordset

            tmprs = QueryExecutor.RunSqlQueryReturn(sqlstmt, 1)

            ' The aggregate query yields a single row. A SUM over no matching rows comes back as
            ' NULL, and the IsDBNull checks then leave both opening figures at 0.
            If tmprs.RecordCount > 0 Then

                While tmprs.EOF = False

                    Opval = 0
                    Opqty1 = 0

                    If IsDBNull(tmprs.Fields("Opqty").Value) = False Then
                        Opqty1 = tmprs.Fields("Opqty").Value
                    End If

                    If IsDBNull(tmprs.Fields("Opbal").Value) = False Then
                        Opval = tmprs.Fields("Opbal").Value
                    End If


                    tmprs.MoveNext()

                End While
            End If

            ' The opening amount is shown only when the value column is enabled; the quantity is
            ' formatted with the inventory quantity decimals, not the fixed 2 used for the row
            ' cells.
            If ReportFilters.Item(10) = "Y" Then
                Lbl_Header5.Text = "Opn. Qty. : " & FormatQty(Opqty1, InventorySettings.QtyDecimal) & ":  Opn.Amt. : " & FormatValue(Opval, 2)
            Else
                Lbl_Header5.Text = "Opn. Qty. : " & FormatQty(Opqty1, InventorySettings.QtyDecimal)
            End If

            ' Fifteen slots (0 to 14). The widest row uses 12 of them: four fixed cells, six
            ' quantity cells, balance and value, so indexes 0 to 11.
            Dim tmpStrArr(14) As String

            Call DirAccess1("StockLedgerItemWiseBin", MastList)

            ' Per row the inner select pulls the unit name (the name of the master whose code is
            ' the item master's v1), the voucher's series code from tran1 and the item name,
            ' alongside the quantities V1 to V3 and the value v6.
            sqlstmt = " select * from ( select dated, VchNo, VchCode,VchType , MasterCode,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=MasterBinItem.MasterCode)) as unit," & _
                    "(select seriescode from tran1 where vchcode=MasterBinItem.vchcode) as series," & _
                    " (select Name from master1 where code=MasterBinItem.MasterCode) as Iname , V1, V2,V3,v6" & _
                    " from MasterBinItem "

            ' Both date bounds are inclusive, and the same tran1 voucher exclusion as the opening
            ' query is applied.
            sqlstmt = sqlstmt & " where " & SQLJW & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) " & " and dated >=" & SqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <=" & SqlDate(CDate(ReportFilters.Item(1)), 0, False) & ""

            If ReportFilters.Item(3) = "ALL" Then

                sqlstmt = sqlstmt & ""

            ElseIf ReportFilters.Item(3) = "GROUP" Then

                sqlstmt = sqlstmt & " and  mastercode in (select code from master1 where parentgrp in (" & GroupCodeList(ReportFilters.Item(4)) & "-1))"

            ElseIf ReportFilters.Item(3) = "ONE" Then

                sqlstmt = sqlstmt & " and mastercode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0) & " "

            ElseIf ReportFilters.Item(3) = "SELECTED" Then

                sqlstmt = sqlstmt & " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "

            ElseIf ReportFilters.Item(3) = "CATEGORY" Then

                sqlstmt = sqlstmt & " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(5), 121, 0) & ")"
            End If

            ' Besides the bin match, rows with postApprovalstatus equal to 0 are dropped here but
            ' not in the opening query.
            sqlstmt = sqlstmt & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 130, 0) & " and postApprovalstatus <> 0 ) as v  "

            ' Rows come grouped by item and in date then voucher order within each item, which is
            ' the order the running balance is built in.
            sqlstmt = sqlstmt & " order by MasterCode,dated,VchCode,VchNo "

            tmprs = New ADODB.Recordset

            tmprs = QueryExecutor.RunSqlQueryReturn(sqlstmt, 1)

            MasterCounter = 1

            Dim CheckFobBalance As Integer

            ' CheckFobBalance switches to 2 after the first listed row and is never set back. The
            ' balance is therefore one running total over all rows in query order, started once
            ' from the opening quantity.
            CheckFobBalance = 1

            Dim Lastcol As Integer
            Lastcol = 1

            i = 1
            While tmprs.EOF = False

                ' reportAbort is read before each row, so setting it elsewhere stops the fill with
                ' the rows added so far left in the list.
                If AppGlobals.reportAbort = True Then Exit While

                ' The percentage uses the counter before it is incremented. With 200 rows the
                ' first row gives CInt(0.5) = 0 and the last gives 200/200*100 = 100, so the value
                ' stays within 0 to 100.
                PrgressBar.Value = CInt(MasterCounter / tmprs.RecordCount * 100)

                MasterCounter = MasterCounter + 1

                ' The array is reused for every row; blanking it keeps cells of disabled or zero
                ' columns empty instead of carrying the previous row's text.
                tmpStrArr(0) = ""
                tmpStrArr(1) = ""
                tmpStrArr(2) = ""
                tmpStrArr(3) = ""
                tmpStrArr(4) = ""
                tmpStrArr(5) = ""
                tmpStrArr(6) = ""
                tmpStrArr(7) = ""
                tmpStrArr(8) = ""
                tmpStrArr(9) = ""
                tmpStrArr(10) = ""
                tmpStrArr(11) = ""
                tmpStrArr(12) = ""
                tmpStrArr(13) = ""
                ' Cells 0 to 3 are date, voucher number, type and item name. Variable columns
                ' start at 4; with only Main (7) and Value (10) on, Main In is 4, Main Out 5,
                ' Balance 6 and Value 7.
                Lastcol = 4

                ' Rows of voucher type 0 are not listed. They overwrite the opening quantity and
                ' value, and the quantity only feeds the balance if such a row comes before the
                ' first listed row.
                If tmprs.Fields("VchType").Value = 0 Then
                    Opqty1 = FormatValue(tmprs.Fields("V1").Value, 2)
                    If IsDBNull(tmprs.Fields("unit").Value) = False Then tmpUnitName = tmprs.Fields("unit").Value
                    Opval = FormatValue(tmprs.Fields("v6").Value, 2)
                End If


                If tmprs.Fields("VchType").Value <> 0 Then

                    ' Example: opening 10, then rows with V1 = 5 and V1 = -3 give balances 15 and
                    ' 12. Only V1 moves the balance; V2 and V3 are shown but not added.
                    If CheckFobBalance = 1 Then
                        Balance = Opqty1 + tmprs.Fields("V1").Value
                        BalQty = Balance
                        CheckFobBalance = 2
                    Else
                        Balance = BalQty + tmprs.Fields("V1").Value
                        BalQty = Balance
                    End If


                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        tmpStrArr(0) = ToCompanyDate(tmprs.Fields("dated").Value)
                    Else
                        tmpStrArr(0) = Trim(Format(tmprs.Fields("dated").Value, "dd-MM-yyyy"))
                    End If

                    tmpStrArr(1) = Trim(tmprs.Fields("VchNo").Value)
                    If tmprs.Fields("VchType").Value = 0 Then tmpStrArr(2) = "Opn" Else tmpStrArr(2) = MasterData.Vchtype2ShortName(tmprs.Fields("VchType").Value)
                    tmpStrArr(3) = tmprs.Fields("Iname").Value

                    ' A positive quantity fills the In cell and its negated negative fills the
                    ' matching Out cell, so each row shows at most one of them per unit; a zero
                    ' leaves both blank. Every enabled column still advances Lastcol, keeping
                    ' later cells aligned with the headers.
                    If ReportFilters.Item(7) = "Y" Then
                        If tmprs.Fields("V1").Value > 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("V1").Value, 2)
                            ' A blank footer slot is seeded with 0 before adding. Totals are
                            ' stored as formatted strings and read back with CDbl on every row, so
                            ' they depend on FormatValue output being convertible by CDbl.
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("V1").Value), 2)
                            Lastcol = Lastcol + 1
                        Else
                            tmpStrArr(Lastcol) = ""
                            Lastcol = Lastcol + 1
                        End If

                    End If

                    If ReportFilters.Item(8) = "Y" Then
                        If tmprs.Fields("V2").Value > 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("V2").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("V2").Value), 2)
                            Lastcol = Lastcol + 1
                        Else
                            tmpStrArr(Lastcol) = ""
                            Lastcol = Lastcol + 1
                        End If
                    End If

                    If ReportFilters.Item(9) = "Y" Then
                        If tmprs.Fields("V3").Value > 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("V3").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("V3").Value), 2)
                            Lastcol = Lastcol + 1
                        Else
                            tmpStrArr(Lastcol) = ""
                            Lastcol = Lastcol + 1
                        End If
                    End If

                    ' Out quantities come from negative values, so they are negated; the Out
                    ' totals are sums of positive numbers.
                    If ReportFilters.Item(7) = "Y" Then
                        If tmprs.Fields("V1").Value < 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("V1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("V1").Value * (-1)), 2)
                            Lastcol = Lastcol + 1
                        Else
                            tmpStrArr(Lastcol) = ""
                            Lastcol = Lastcol + 1
                        End If
                    End If

                    If ReportFilters.Item(8) = "Y" Then
                        If tmprs.Fields("V2").Value < 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("V2").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("V2").Value * (-1)), 2)
                            Lastcol = Lastcol + 1
                        Else
                            tmpStrArr(Lastcol) = ""
                            Lastcol = Lastcol + 1
                        End If
                    End If

                    If ReportFilters.Item(9) = "Y" Then
                        If tmprs.Fields("V3").Value < 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("V3").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("V3").Value * (-1)), 2)
                            Lastcol = Lastcol + 1
                        Else
                            tmpStrArr(Lastcol) = ""
                            Lastcol = Lastcol + 1
                        End If
                    End If

                    ' The balance cell is always present and sits right after the last enabled
                    ' quantity column; its total is not accumulated.
                    tmpStrArr(Lastcol) = FormatValue(Balance, 2)
                    Lastcol = Lastcol + 1

                    ' A positive v6 is shown as is, and zero or negative values are negated, so
                    ' the cell and its footer total carry the magnitude whatever the sign. Lastcol
                    ' is not advanced because value is the last column.
                    If ReportFilters.Item(10) = "Y" Then
                        If tmprs.Fields("v6").Value > 0 Then
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("v6").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("v6").Value), 2)
                        Else
                            tmpStrArr(Lastcol) = FormatValue(tmprs.Fields("v6").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(Lastcol))) = 0 Then Throw_Total_Footer(Lastcol) = 0
                            Throw_Total_Footer(Lastcol) = FormatValue(CDbl(Throw_Total_Footer(Lastcol)) + CDbl(tmprs.Fields("v6").Value * (-1)), 2)
                        End If
                    End If


                    Dim itmx As New ListViewItem(tmpStrArr)

                    If tmprs.Fields("VchType").Value = 0 Then
                        ' The Tag holds three fields, each ending in a semicolon: for a listed row
                        ' these are the voucher code, voucher type and series; for a type 0 row
                        ' the first field would be the item code instead.
                        itmx.Tag = tmprs.Fields("mastercode").Value & ";" & tmprs.Fields("VchType").Value & ";" & tmprs.Fields("series").Value & ";"
                    Else
                        itmx.Tag = tmprs.Fields("vchcode").Value & ";" & tmprs.Fields("VchType").Value & ";" & tmprs.Fields("series").Value & ";"
                    End If

                    MastList.Items.Add(itmx)

                End If

                ' MoveNext sits outside the VchType check, so unlisted type 0 rows still advance
                ' the recordset and the loop cannot stall on them.
                tmprs.MoveNext()

            End While

        End If

        ' Both paths end here. Setting reportAbort and tmpentercnt leaves the shared flags in
        ' their finished state, and DoEvents lets the hidden progress bar repaint before control
        ' returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
