' Builds a sales analysis for one item in which parties are grouped by their parent group, and
' fills a ListView with one row per group. The method first lays out the columns from the report
' filters. It then walks each parent group and each party in it, summing that party's sale,
' return, nett, amount, GST and voucher-count figures, which come from one SQL statement per
' party. Each group's figures go into a reused string array whose slot order must match the column
' order, while the same slots of Throw_Total_Footer collect the column totals. A call made while
' RefreshReport is ticked and a build is already flagged skips the rebuild and only raises the
' abort flags. Both paths end by setting the shared AppGlobals flags and letting pending UI
' messages run.
Partial Public Class MixReport

    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the changes: ReportReload turns True once a
    ''' build starts, and Throw_Total_Footer holds the column totals as strings. ReportFilters is
    ''' read by position: 0 item name, 1 "Y" or "N" material center switch, 2 material center name,
    ''' 3 and 4 the date range, 5 the mode text, 7 list every group, 8 GST columns, 9 voucher
    ''' counts, 12 amount columns. Entries 6, 10 and 11 are only copied into each row's Tag.
    ''' </summary>
    Public Sub loadSalesOneItemAllPartyGroups(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how the header shows the date
        ' range.
        Const BS_DateIcon As String = CompanyDateTypeAD
        ' One-based position of the group being loaded; it only drives the progress bar.
        Dim RowCounter As Long

        ' This branch is taken only when a build has already begun (ReportReload True) and the
        ' refresh box is ticked. The list is left as it is, and the abort flag is raised instead;
        ' the group loop checks that flag before each group.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form handle pending messages so the hidden progress bar shows before the
            ' method returns.
            Application.DoEvents()
        Else
            ' Set before any work, so that a later call with RefreshReport ticked takes the branch
            ' above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "One Item - All Parties Sale Analysis"
            ' Rows and columns are removed so the layout below starts again from column 0, which
            ' the slot indices used for the row text assume.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before the header lines below, so any text this call gives Lbl_Header2,
            ' Lbl_Header3 or (when the material center filter is on) Lbl_Header4 is replaced by
            ' them.
            Call Header_Footer_Lbl_Caption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Item Name  : " & ReportFilters(0) 'itemname
            ' The material center line is written only when ReportFilters(1) is "Y"; otherwise
            ' Lbl_Header4 keeps whatever text it already had.
            If ReportFilters(1) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(2) 'Material Center
            ' With the matching company date type the two dates go through DateIcon as given;
            ' otherwise they are parsed with CDate and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = BS_DateIcon Then
                Lbl_Header3.Text = "Date From : " & DateIcon(ReportFilters(3)) & " To : " & DateIcon(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' Column 0 always holds the group name. Every column added after it must be matched,
            ' in the same order, by a slot in TastingStr and by the same index in
            ' Throw_Total_Footer further down.
            MastList.Columns.Add("Group", 240, HorizontalAlignment.Left)

            ' Quantity columns depend on the mode text in ReportFilters(5). A mode text other than
            ' the four listed adds no quantity columns.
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

            ' Amount columns appear only when ReportFilters(12) is "Y", and every mode ends them
            ' with an Avg Price column. The footer pass after the group loop relies on that column
            ' sitting right after the nett, sale or return amount column.
            If ReportFilters(12) = "Y" Then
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

            ' "Nett Sale" and "Sales And Sales Return" both fall to the Else and get both GST
            ' columns, sale first and return second.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Voucher counts are always the last columns. That is why the row code below does not
            ' advance its slot index after a single count column.
            If ReportFilters(9) = "Y" Then
                If ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
                End If
            End If

            ' Details view is what shows the column headers and the subitems of each row.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called once the column set is final and before any row is added.
            Call AddLoadTempTable("SalesOneItemAllPartyGroups", MastList)

            ' Fourteen slots (0 to 13). The widest layout, "Sales And Sales Return" with amounts,
            ' GST and counts, fills 12 of them: group, 3 quantities, 4 amount columns, 2 GST and 2
            ' counts.
            Dim TastingStr(13) As String 'vchcodewise loading
            Dim lvitem As ListViewItem
            Dim Sqlqry As String

            ' Lists each distinct parent group (code pgrpode, name pgrp) of the parties in
            ' tran1.v1 on vouchers of type 9 or 3, sorted by group name. No item, date or material
            ' center filter applies here, so a group can end with every total at zero;
            ' ReportFilters(7) decides whether such groups get a row.
            Sqlqry = "select pgrpode,pgrp from (select (select parentgrp from master1 where code in (tran1.v1) ) as pgrpode,(select name from master1 where code in (select parentgrp from master1 where code in (tran1.v1))) as pgrp from tran1 where vchtype in (9,3) ) as v group by pgrpode,pgrp order by pgrp"
            Dim rs1 As New ADODB.Recordset
            rs1 = QueryExecutor.RunSqlQueryReturn(Sqlqry, 1)

            ' Starts at 1 so the first group already moves the bar by one share of the total.
            RowCounter = 1
            ' Outer loop over parent groups; each pass adds at most one row to the list.
            While rs1.EOF = False

                ' Checked before each group so that a later call with RefreshReport ticked can
                ' stop the load; rows already added stay in the list. This method never sets the
                ' flag to False, so it must be False on entry for any group to load.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' Example with 3 groups: 1/3, 2/3 and 3/3 of 100 give 33.3, 66.7 and 100, which
                ' become 33, 67 and 100 as the bar's integer value.
                PrgressBar.Value = (RowCounter / rs1.RecordCount) * 100
                RowCounter = RowCounter + 1

                ' A local declared without an initializer inside a VB loop body keeps its value
                ' from the previous pass, so the ten totals are zeroed explicitly below. RecCount
                ' has an initializer and so restarts at slot 0 for each group.
                Dim TotSaleBills, TotSrtnBills, TotSaleQty, TotSrtnQty, TotNettSaleQty, TotSaleAmt, TotSrtnAmt, TotNettSaleAmt, SaleGstAmt, SrtnGstAmt As Double
                Dim RecCount As Integer = 0
                TotSaleBills = 0
                TotSrtnBills = 0
                TotSaleQty = 0
                TotSrtnQty = 0
                TotNettSaleQty = 0
                TotSaleAmt = 0
                TotSrtnAmt = 0
                TotNettSaleAmt = 0
                SaleGstAmt = 0
                SrtnGstAmt = 0

                ' Selects the distinct parties (tran1.v1) that have vouchers of type 9 or 3 and
                ' whose master record has this group as parentgrp. The group code is pasted into
                ' the IN list just as it comes from rs1.
                Dim Sql As String = "select v1 from tran1 where vchtype in (9,3) and v1 in (select code from master1 where parentgrp in (" & rs1.Fields("pgrpode").Value & ")) group by v1"

                Dim rs As New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                ' Runs one statement per party and adds its results into the group totals, so a
                ' group's row is the sum over its parties.
                While rs.EOF = False

                    Sql = ""
                    'vchcode only
                    Sql = "select DISTINCT mastercode1 "

                    ' Counts the distinct type 9 voucher codes that carry the item for this party
                    ' within the date range. Unlike the sums below, it does not require
                    ' trantype=1.
                    Sql = Sql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ") and  vchtype in (9) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ") "
                    ' ReportFilters(1) must be "Y" or "N". Each branch supplies the closing
                    ' parentheses and the alias, so any other value leaves the sub-select
                    ' unterminated.
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as m ) as salevch"
                    End If

                    ' Same count for type 3 vouchers. The derived table here is aliased v instead
                    ' of m; each alias is local to its own sub-select.
                    Sql = Sql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ") and  vchtype in (3)  and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ") "
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as v ) as srtnvch"
                    End If

                    ' Sums v145 over the item's trantype 1 rows on this party's type 9 vouchers in
                    ' range. The result is NULL when no row matches, and the reading loop skips
                    ' NULL values.
                    Sql = Sql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (9)  and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as saleqty"
                    End If
                    ' Same quantity sum for type 3 vouchers; it feeds srtnqty.
                    Sql = Sql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (3) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ") "
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as srtnqty"
                    End If
                    ' Sums v145 over both voucher types at once, with no sign change here. The
                    ' nett figure is therefore whatever the stored values of the two types add up
                    ' to.
                    Sql = Sql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (9,3) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as nettsaleqty"
                    End If
                    ' v3 feeds the amount columns under the same conditions as the quantity sums;
                    ' this one covers type 9 vouchers for saleamt.
                    Sql = Sql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (9) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as saleamt"
                    End If
                    ' Return amount: v3 on type 3 vouchers.
                    Sql = Sql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (3) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as srtnamt"
                    End If
                    ' Like the nett quantity, the nett amount adds v3 over both types without any
                    ' sign adjustment.
                    Sql = Sql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (9,3) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as nettsaleamt"
                    End If
                    ' The sale GST is the sum of v15, v16 and v17 per row. If any of the three is
                    ' NULL in a row, that row's sum is NULL, and SQL SUM ignores it.
                    Sql = Sql & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (9) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as salegstamt"
                    End If
                    ' Same GST sum for type 3 vouchers.
                    Sql = Sql & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rs("v1").Value & ")" & " and  vchtype in (3) and dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ")"
                    If ReportFilters(1) = "Y" Then
                        Sql = Sql & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt"
                    ElseIf ReportFilters(1) = "N" Then
                        Sql = Sql & ") as srtngstamt"
                    End If

                    ' No sub-select refers to alias t, so every row of this outer query carries
                    ' the same ten values. The outer WHERE only decides whether any row comes
                    ' back, one per distinct mastercode1 matched. It is not limited to this party,
                    ' so it yields a row whenever the item has a trantype 1 row of either type in
                    ' the range; with no row, nothing is added for the party.
                    Sql = Sql & " FROM tran2 as t  WHERE t.mastercode1 in (" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ") and t.trantype=1 and t.vchtype in (9,3) " & " and t.dated >= " & DateIconv(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & DateIconv(CDate(ReportFilters(4)), 0, False) & ""
                    ' This material center condition mirrors the one inside each sub-select.
                    If ReportFilters(1) = "Y" Then Sql = Sql & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")" ' Material Center fil
                    Dim rs2 As New ADODB.Recordset
                    rs2 = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                    ' Each field is tested with IsDBNull before it is added, because a SUM or
                    ' scalar sub-select with nothing to match returns NULL; NULL figures therefore
                    ' add nothing.
                    While rs2.EOF = False
                        If IsDBNull(rs2.Fields("salevch").Value) = False Then TotSaleBills = TotSaleBills + rs2.Fields("salevch").Value
                        If IsDBNull(rs2.Fields("srtnvch").Value) = False Then TotSrtnBills = TotSrtnBills + rs2.Fields("srtnvch").Value
                        ' Sale and return quantities are added as absolute values per party, while
                        ' nett quantity, amounts and GST keep their sign; the group's nett quantity
                        ' is shown as a positive value. Example: party A nett qty -5 and party B
                        ' nett qty 3 give a group total of 2.
                        If IsDBNull(rs2.Fields("saleqty").Value) = False Then If rs2.Fields("saleqty").Value < 0 Then TotSaleQty = TotSaleQty + (rs2.Fields("saleqty").Value * -1) Else TotSaleQty = TotSaleQty + rs2.Fields("saleqty").Value
                        If IsDBNull(rs2.Fields("srtnqty").Value) = False Then If rs2.Fields("srtnqty").Value < 0 Then TotSrtnQty = TotSrtnQty + (rs2.Fields("srtnqty").Value * -1) Else TotSrtnQty = TotSrtnQty + rs2.Fields("srtnqty").Value
                        ' Nett quantity keeps its sign per party here; only the group total is
                        ' made positive afterwards.
                        If IsDBNull(rs2.Fields("nettsaleqty").Value) = False Then TotNettSaleQty = TotNettSaleQty + rs2.Fields("nettsaleqty").Value
                        If IsDBNull(rs2.Fields("saleamt").Value) = False Then TotSaleAmt = TotSaleAmt + rs2.Fields("saleamt").Value
                        If IsDBNull(rs2.Fields("srtnamt").Value) = False Then TotSrtnAmt = TotSrtnAmt + rs2.Fields("srtnamt").Value
                        If IsDBNull(rs2.Fields("nettsaleamt").Value) = False Then TotNettSaleAmt = TotNettSaleAmt + rs2.Fields("nettsaleamt").Value
                        If IsDBNull(rs2.Fields("salegstamt").Value) = False Then SaleGstAmt = SaleGstAmt + rs2.Fields("salegstamt").Value
                        ' GST totals keep their stored signs, both per party and per group.
                        If IsDBNull(rs2.Fields("srtngstamt").Value) = False Then SrtnGstAmt = SrtnGstAmt + rs2.Fields("srtngstamt").Value

                        rs2.MoveNext()
                    End While
                    rs2.Close()

                    rs.MoveNext()
                End While
                ' All parties of the group are done, so the totals now hold the group's figures.
                rs.Close()
                ' Example: a group nett total of -12 is shown and added to the footer as 12, and
                ' the averages below divide by this positive figure.
                If TotNettSaleQty < 0 Then TotNettSaleQty = TotNettSaleQty * -1


                ' Cleared for every group because the array is shared across groups. A skipped
                ' slot or a shorter layout must not show values left over from the previous group.
                TastingStr(0) = ""
                TastingStr(1) = ""
                TastingStr(2) = ""
                TastingStr(3) = ""
                TastingStr(4) = ""
                TastingStr(5) = ""
                TastingStr(6) = ""
                TastingStr(7) = ""
                TastingStr(8) = ""
                TastingStr(9) = ""
                TastingStr(10) = ""
                TastingStr(11) = ""
                TastingStr(12) = ""
                TastingStr(13) = ""

                ' With ReportFilters(7) set to "Y", every group gets a row even when all its
                ' totals are zero. Otherwise the Else branch adds a row only for groups with some
                ' sale or return quantity. Both branches fill the slots the same way.
                If ReportFilters(7) = "Y" Then
                    ' Slot 0 is the group name. RecCount then walks the slots in the same order in
                    ' which the columns were added.
                    TastingStr(RecCount) = rs1.Fields("pgrp").Value
                    RecCount = RecCount + 1
                    If ReportFilters(5) = "Nett Sale" Then
                        ' Each figure goes into its slot and into the same index of
                        ' Throw_Total_Footer, so slot n and footer entry n always describe column
                        ' n.
                        TastingStr(RecCount) = Val_Report_Format(TotNettSaleQty, 2)
                        ' The footer entry is a string; a blank one is set to 0 first so the
                        ' addition below has a number to start from. The new total is stored back
                        ' as formatted text and read again for the next group.
                        If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                        Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleQty, 2)
                        RecCount = RecCount + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        ' Sales And Sales Return: slots 1, 2 and 3 take the sale, return and nett
                        ' quantities.
                        TastingStr(RecCount) = Val_Report_Format(TotSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                        Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleQty, 2)
                        RecCount = RecCount + 1
                        TastingStr(RecCount) = Val_Report_Format(TotSrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                        Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnQty, 2)
                        RecCount = RecCount + 1
                        TastingStr(RecCount) = Val_Report_Format(TotNettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                        Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleQty, 2)
                        RecCount = RecCount + 1
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        TastingStr(RecCount) = Val_Report_Format(TotSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                        Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleQty, 2)
                        RecCount = RecCount + 1
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        TastingStr(RecCount) = Val_Report_Format(TotSrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                        Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnQty, 2)
                        RecCount = RecCount + 1
                    End If

                    If ReportFilters(12) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            ' Nett Sale with amounts: slot 2 takes the nett amount and slot 3 the
                            ' average price.
                            TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleAmt, 2)
                            RecCount = RecCount + 1
                            ' The average is the nett amount over the positive nett quantity; for
                            ' example, 1200 over 40 gives 30. A zero quantity writes 0 instead of
                            ' dividing.
                            If TotNettSaleQty <> 0 Then
                                TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt / TotNettSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                ' The footer adds up the per-group averages here, but that total
                                ' is replaced after the loop by total amount over total quantity.
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotNettSaleAmt / TotNettSaleQty), 2)
                                RecCount = RecCount + 1
                            Else
                                TastingStr(RecCount) = Val_Report_Format(0, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                ' Adding 0 still runs the blank check and the formatting, so the
                                ' average column's footer entry is never blank once any row is
                                ' written.
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                RecCount = RecCount + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            ' Slots 4, 5, 6 and 7 take the sale amount, return amount, nett amount
                            ' and average, matching the columns added in that order.
                            TastingStr(RecCount) = Val_Report_Format(TotSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleAmt, 2)
                            RecCount = RecCount + 1
                            TastingStr(RecCount) = Val_Report_Format(TotSrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnAmt, 2)
                            RecCount = RecCount + 1
                            TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleAmt, 2)
                            RecCount = RecCount + 1
                            ' Same zero guard as in Nett Sale. The average slot always gets a
                            ' value, so RecCount stays aligned with the Avg Price column.
                            If TotNettSaleQty <> 0 Then
                                TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt / TotNettSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotNettSaleAmt / TotNettSaleQty), 2)
                                RecCount = RecCount + 1
                            Else
                                TastingStr(RecCount) = Val_Report_Format(0, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                RecCount = RecCount + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            ' Sales Only: slot 2 takes the sale amount and slot 3 the average.
                            TastingStr(RecCount) = Val_Report_Format(TotSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleAmt, 2)
                            RecCount = RecCount + 1
                            ' The Sales Only average divides by the absolute sale quantity; for
                            ' example, 500 over 20 gives 25.
                            If TotSaleQty <> 0 Then
                                TastingStr(RecCount) = Val_Report_Format(TotSaleAmt / TotSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotSaleAmt / TotSaleQty), 2)
                                RecCount = RecCount + 1
                            Else
                                TastingStr(RecCount) = Val_Report_Format(0, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                RecCount = RecCount + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ' Sales Return Only: slot 2 takes the return amount and slot 3 the
                            ' average.
                            TastingStr(RecCount) = Val_Report_Format(TotSrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnAmt, 2)
                            RecCount = RecCount + 1
                            ' The return quantity is absolute while the return amount keeps its
                            ' sign, so the average takes the amount's sign: -300 over 10 gives
                            ' -30.
                            If TotSrtnQty <> 0 Then
                                TastingStr(RecCount) = Val_Report_Format(TotSrtnAmt / TotSrtnQty, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotSrtnAmt / TotSrtnQty), 2)
                                RecCount = RecCount + 1
                            Else
                                TastingStr(RecCount) = Val_Report_Format(0, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                RecCount = RecCount + 1
                            End If
                        End If
                    End If

                    ' GST slots follow the amount slots, or the quantity slots when amounts are
                    ' off. Nett Sale and Sales And Sales Return both write sale GST first and
                    ' return GST second.
                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(5) = "Sales Only" Then
                            TastingStr(RecCount) = Val_Report_Format(SaleGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SaleGstAmt, 2)
                            RecCount = RecCount + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            TastingStr(RecCount) = Val_Report_Format(SrtnGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SrtnGstAmt, 2)
                            RecCount = RecCount + 1
                        Else
                            TastingStr(RecCount) = Val_Report_Format(SaleGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SaleGstAmt, 2)
                            RecCount = RecCount + 1
                            TastingStr(RecCount) = Val_Report_Format(SrtnGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SrtnGstAmt, 2)
                            RecCount = RecCount + 1
                        End If
                    End If

                    ' Count slots come last. In Sales Only and Sales Return Only, RecCount is not
                    ' advanced afterwards, since no later slot is written before the row is built.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Sales Only" Then
                            ' Counts are summed Doubles and go through the same formatting call as
                            ' the other figures.
                            TastingStr(RecCount) = Val_Report_Format(TotSaleBills, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleBills, 2)
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            TastingStr(RecCount) = Val_Report_Format(TotSrtnBills, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnBills, 2)
                        Else
                            TastingStr(RecCount) = Val_Report_Format(TotSaleBills, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleBills, 2)
                            RecCount = RecCount + 1
                            TastingStr(RecCount) = Val_Report_Format(TotSrtnBills, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnBills, 2)
                        End If
                    End If

                    ' The row takes all 14 strings; slots beyond the last column stay empty.
                    lvitem = New ListViewItem(TastingStr)
                    ' Tag fields are positional and separated by ';': a fixed report key, the
                    ' group name, filters 0 to 6, two literal "N" values, then filters 7 to 12,
                    ' with a trailing ';'. Anything that splits this tag depends on that order.
                    lvitem.Tag = "SalesOneItemGroupofParties" & ";" & rs1.Fields("pgrp").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                    MastList.Items.Add(lvitem)
                Else
                    ' Holds the text form of a Boolean, which If converts back. Nett Sale and
                    ' Sales And Sales Return both use the Else test, so a group whose sales and
                    ' returns cancel to a nett quantity of 0 is still listed.
                    Dim AddBlankLine As String
                    If ReportFilters(5) = "Sales Only" Then
                        AddBlankLine = TotSaleQty <> 0
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        AddBlankLine = TotSrtnQty <> 0
                    Else
                        AddBlankLine = TotSaleQty <> 0 Or TotSrtnQty <> 0
                    End If
                    If AddBlankLine Then

                        ' From here the slots are filled exactly as in the branch above, step for
                        ' step. A change to one layout has to be copied to the other.
                        TastingStr(RecCount) = rs1.Fields("pgrp").Value
                        RecCount = RecCount + 1
                        If ReportFilters(5) = "Nett Sale" Then
                            TastingStr(RecCount) = Val_Report_Format(TotNettSaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleQty, 2)
                            RecCount = RecCount + 1
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            TastingStr(RecCount) = Val_Report_Format(TotSaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleQty, 2)
                            RecCount = RecCount + 1
                            TastingStr(RecCount) = Val_Report_Format(TotSrtnQty, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnQty, 2)
                            RecCount = RecCount + 1
                            TastingStr(RecCount) = Val_Report_Format(TotNettSaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleQty, 2)
                            RecCount = RecCount + 1
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            TastingStr(RecCount) = Val_Report_Format(TotSaleQty, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleQty, 2)
                            RecCount = RecCount + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            TastingStr(RecCount) = Val_Report_Format(TotSrtnQty, 2)
                            If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                            Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnQty, 2)
                            RecCount = RecCount + 1
                        End If

                        If ReportFilters(12) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleAmt, 2)
                                RecCount = RecCount + 1
                                ' Same division guard as in the branch above; the slot is written
                                ' either way to keep the columns aligned.
                                If TotNettSaleQty <> 0 Then
                                    TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt / TotNettSaleQty, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotNettSaleAmt / TotNettSaleQty), 2)
                                    RecCount = RecCount + 1
                                Else
                                    TastingStr(RecCount) = Val_Report_Format(0, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                    RecCount = RecCount + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                TastingStr(RecCount) = Val_Report_Format(TotSaleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleAmt, 2)
                                RecCount = RecCount + 1
                                TastingStr(RecCount) = Val_Report_Format(TotSrtnAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnAmt, 2)
                                RecCount = RecCount + 1
                                TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotNettSaleAmt, 2)
                                RecCount = RecCount + 1
                                If TotNettSaleQty <> 0 Then
                                    TastingStr(RecCount) = Val_Report_Format(TotNettSaleAmt / TotNettSaleQty, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotNettSaleAmt / TotNettSaleQty), 2)
                                    RecCount = RecCount + 1
                                Else
                                    TastingStr(RecCount) = Val_Report_Format(0, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                    RecCount = RecCount + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Only" Then
                                TastingStr(RecCount) = Val_Report_Format(TotSaleAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleAmt, 2)
                                RecCount = RecCount + 1
                                If TotSaleQty <> 0 Then
                                    TastingStr(RecCount) = Val_Report_Format(TotSaleAmt / TotSaleQty, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotSaleAmt / TotSaleQty), 2)
                                    RecCount = RecCount + 1
                                Else
                                    TastingStr(RecCount) = Val_Report_Format(0, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                    RecCount = RecCount + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                TastingStr(RecCount) = Val_Report_Format(TotSrtnAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnAmt, 2)
                                RecCount = RecCount + 1
                                If TotSrtnQty <> 0 Then
                                    TastingStr(RecCount) = Val_Report_Format(TotSrtnAmt / TotSrtnQty, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + (TotSrtnAmt / TotSrtnQty), 2)
                                    RecCount = RecCount + 1
                                Else
                                    TastingStr(RecCount) = Val_Report_Format(0, 2)
                                    If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                    Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + 0, 2)
                                    RecCount = RecCount + 1
                                End If
                            End If
                        End If

                        ' GST slots, filled the same way as when every group is listed.
                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(5) = "Sales Only" Then
                                TastingStr(RecCount) = Val_Report_Format(SaleGstAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SaleGstAmt, 2)
                                RecCount = RecCount + 1
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                TastingStr(RecCount) = Val_Report_Format(SrtnGstAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SrtnGstAmt, 2)
                                RecCount = RecCount + 1
                            Else
                                TastingStr(RecCount) = Val_Report_Format(SaleGstAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SaleGstAmt, 2)
                                RecCount = RecCount + 1
                                TastingStr(RecCount) = Val_Report_Format(SrtnGstAmt, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + SrtnGstAmt, 2)
                                RecCount = RecCount + 1
                            End If
                        End If

                        ' Count slots come last here too, and nothing is written after them before
                        ' the row is built.
                        If ReportFilters(9) = "Y" Then
                            If ReportFilters(5) = "Sales Only" Then
                                TastingStr(RecCount) = Val_Report_Format(TotSaleBills, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleBills, 2)
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                TastingStr(RecCount) = Val_Report_Format(TotSrtnBills, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnBills, 2)
                            Else
                                TastingStr(RecCount) = Val_Report_Format(TotSaleBills, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSaleBills, 2)
                                RecCount = RecCount + 1
                                TastingStr(RecCount) = Val_Report_Format(TotSrtnBills, 2)
                                If Len(Trim(Throw_Total_Footer(RecCount))) = 0 Then Throw_Total_Footer(RecCount) = 0
                                Throw_Total_Footer(RecCount) = Val_Report_Format(Throw_Total_Footer(RecCount) + TotSrtnBills, 2)
                            End If
                        End If

                        ' Built and tagged the same way as in the branch for ReportFilters(7) =
                        ' "Y".
                        lvitem = New ListViewItem(TastingStr)
                        lvitem.Tag = "SalesOneItemGroupofParties" & ";" & rs1.Fields("pgrp").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                        MastList.Items.Add(lvitem)

                    End If

                End If

                ' Advances to the next group; reached for every group, whether a row was added or
                ' not.
                rs1.MoveNext()

            End While

            ' After all groups, the average footer is recomputed from the footer totals, so it
            ' becomes a weighted average instead of the sum of per-group averages.
            If ReportFilters(12) = "Y" Then
                ' qtycol and avgcol are the footer indices of the divisor quantity and of the
                ' average. Sales And Sales Return gives qtycol 3 (nett quantity) and avgcol 7,
                ' with the nett amount at 6; the other three modes give qtycol 1 and avgcol 3,
                ' with the amount at 2.
                Dim qtycol As Integer = 1, avgcol As Integer = 0
                If ReportFilters(5) = "Sales And Sales Return" Then
                    qtycol = qtycol + 2 : avgcol = qtycol + 4
                ElseIf ReportFilters(5) = "Nett Sale" Or ReportFilters(5) = "Sales Only" Or ReportFilters(5) = "Sales Return Only" Then
                    avgcol = qtycol + 2
                End If
                ' avgcol stays 0 for an unknown mode text, and the footer is left alone when no
                ' group wrote an average. Example: an amount total of 1000 over a quantity total
                ' of 40 gives 25, whatever the per-group averages summed to.
                If avgcol > 0 AndAlso Len(Trim(Throw_Total_Footer(avgcol))) > 0 Then
                    ' CDbl reads the formatted footer text back as a number before the zero test
                    ' and the division.
                    If CDbl(Throw_Total_Footer(qtycol)) = 0 Then
                        Throw_Total_Footer(avgcol) = Val_Report_Format(0, 2)
                    Else
                        Throw_Total_Footer(avgcol) = Val_Report_Format(CDbl(Throw_Total_Footer(avgcol - 1)) / CDbl(Throw_Total_Footer(qtycol)), 2)
                    End If
                End If
            End If
        End If
        ' Runs after both branches: the same flags are raised and the progress bar is hidden
        ' whether the list was built, stopped midway or not started.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
