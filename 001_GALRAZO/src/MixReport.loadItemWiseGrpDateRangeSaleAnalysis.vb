' Builds an item-group sales analysis for a date range in a ListView. It sets up columns from the
' report filters, reads each group from master1, runs one aggregate query per group against tran2
' and gstsummary, and adds rows while keeping running column totals in Throw_Total_Footer.
' ReportFilters drives all of it: index 9 picks the mode, 5, 7 and 8 switch on the amount, GST and
' voucher-count columns, 6 decides whether groups without vouchers appear, 0 and 1 narrow the
' figures to one master, 2 and 3 bound the dates, and 4 supplies the name expression. Column
' headers and row cells are chosen by the same nested conditions in the same order, so the two
' must be changed together. AppGlobals.reportAbort stops the group loop, and ReportReload together
' with the RefreshReport box short-circuits a repeated call.
Imports ADODB

Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList with one row per item group and writes per-column grand totals into
    ''' Throw_Total_Footer, whose slot numbers match the ListView column indexes (slot 2 is the
    ''' first figure column). ReportReload is ByRef so the caller keeps the flag this method sets,
    ''' and Lbl_Header2 and Lbl_Header3 are refilled from the filters after being cleared.
    ''' </summary>
    Public Sub loadItemWiseGrpDateRangeSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                   ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                   ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                   ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                   ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                                   ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                   ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The query runner and the master lookup come from shared application state; DBQ runs both
        ' the group list query and every per-group aggregate query.
        Dim DBQ As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim MastObject As GALRAZO.MasterService = AppGlobals.MasterData
        ' One-based position of the group being processed, used only to drive the progress bar.
        Dim tmpcntr As Long

        ' Holds one ListView row with 15 cells available; the widest layout (Sales And Sales
        ' Return with amounts, GST and voucher counts all on) fills 12 of them: name, unit, three
        ' quantities, four amount cells, GST and two counts.
        Dim RowStr(14) As String
        Dim ColCounter As Integer


        '******************* CODE FOR LOAD CONTROL DATA *********************

        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True 'THIS IS FLAG FOR ABORT REPROT
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marks that a load has started, so with the refresh box ticked the next call takes the
        ' early exit above.
        ReportReload = True
        '************************* CODE FOR FILL MASTER INTO LISTVIEW *******************

        LableHading.Text = "Item Wise Grp Sales Analysis"

        ' Columns are cleared as well as items because the column set depends on the filters and
        ' can differ between calls.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Done before any row is built, because the row loop only seeds blank Throw_Total_Footer
        ' slots and adds to them, never resetting a slot itself.
        Call Clear_Header_N_Footer_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, _
                                         Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' The first two columns are fixed and every figure column starts at index 2, which is why
        ' ColCounter starts at 2 in the row loop.
        MastList.Columns.Add("Item Group Name", 240, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)

        ' Filter 9 picks the report mode by exact string match. Filter 5 adds the amount and
        ' average-price columns, 7 adds a GST column and 8 adds voucher-count columns. The order
        ' in which columns are added here is the order in which cells are written to RowStr below,
        ' so a new column must go into both places at the same position.
        If ReportFilters(9) = "Sales And Sales Return" Then

            MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)

            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                ' This mode gets two count columns, one for sales vouchers and one for return
                ' vouchers; the other modes each show a single count.
                MastList.Columns.Add("No. of Vch (Sales)", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of Vch (S Return)", 90, HorizontalAlignment.Right)
            End If

        ElseIf ReportFilters(9) = "Nett Sale" Then

            MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of Vch (Sales)", 130, HorizontalAlignment.Right)
            End If

        ElseIf ReportFilters(9) = "Sales Only" Then

            MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of Vch (Sales)", 130, HorizontalAlignment.Right)
            End If

        ElseIf ReportFilters(9) = "Sales Return Only" Then

            MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of Vch (S Return)", 130, HorizontalAlignment.Right)
            End If

        End If

        ' The master name line is shown only when filter 0 is "Y", while the query further down
        ' switches to its narrowed form for any value other than "N".
        If ReportFilters(0) = "Y" Then
            Lbl_Header2.Text = "MC Name : " & ReportFilters(1)
        End If

        ' AD-type companies get their dates through as_g; all other companies get the dd-MM-yyyy
        ' pattern.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
            Lbl_Header3.Text = ("Date From : " & as_g(CDate(ReportFilters(2))) & " To : " & as_g(CDate(ReportFilters(3))))
        Else
            Lbl_Header3.Text = ("Date From : " & Format(CDate(ReportFilters(2)), ("dd-MM-yyyy")) & " To : " & Format(CDate(ReportFilters(3)), ("dd-MM-yyyy")))
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call AlterControlView("ItemWiseGrpDateRangeSaleAnalysis", MastList)


        Dim LVItem As ListViewItem
        ' Each master1 row with mastertype 5 is one candidate group, taken in name order. Filter 4
        ' is spliced in as a column expression and read back as nme, which becomes the row caption
        ' and part of the row tag.
        Dim TempQ As String = "select code , " & ReportFilters(4) & " as nme from master1 where mastertype=5 order by name "

        Dim RsMaster As New ADODB.Recordset
        Dim RsTemp As ADODB.Recordset

        ' Only the code and nme fields of this recordset are read: code builds the IN list for the
        ' per-group query, nme fills column 0.
        RsMaster = DBQ.RunSqlQueryReturn(TempQ, 1)

        Dim tmpMasterCl As String
        Dim netqty As Double
        Dim netamt As Double
        Dim salesvchcnt As Double
        Dim sreturnvchcnt As Double
        Dim salesqty As Double
        Dim salesamt As Double
        Dim sreturnqty As Double
        Dim sreturnamt As Double
        Dim gstamt As Double
        Dim avgprice As Double

        Dim FinalQuery As String

        tmpcntr = 1
        ' Runs one aggregate query per group. The loop stops as soon as AppGlobals.reportAbort is
        ' True, so if that flag is already True on entry no rows are added.
        While RsMaster.EOF = False

            If AppGlobals.reportAbort = True Then
                Exit While
            End If

            ' Percentage of groups reached so far, counting the current one; with 4 groups the bar
            ' reads 25, 50, 75 and finally 100.
            PrgressBar.Value = ((tmpcntr / RsMaster.RecordCount) * 100)
            tmpcntr = tmpcntr + 1

            ' Cells are blanked for each group so that any cell the current layout does not write
            ' stays empty instead of carrying a value from the previous group.
            RowStr(0) = ""
            RowStr(1) = ""
            RowStr(2) = ""
            RowStr(3) = ""
            RowStr(4) = ""
            RowStr(5) = ""
            RowStr(6) = ""
            RowStr(7) = ""
            RowStr(8) = ""
            RowStr(9) = ""
            RowStr(10) = ""
            RowStr(11) = ""
            RowStr(12) = ""
            RowStr(13) = ""

            tmpMasterCl = ""

            ' Every figure is reset per group; each is then overwritten from the query result, or
            ' set to 0 when its field is NULL.
            netqty = 0 : netamt = 0 : salesvchcnt = 0 : sreturnvchcnt = 0 : salesqty = 0 : salesamt = 0 : sreturnqty = 0 : sreturnamt = 0 : gstamt = 0 : avgprice = 0

            ' The resulting string is placed verbatim inside every IN (...) list of the per-group
            ' query, both for tran2.mastercode1 and for gstsummary.itemcode.
            tmpMasterCl = cnt(RsMaster("code").Value) & "-1"

            ' With "N" the query covers all tran2 lines of the group. The Else branch builds the
            ' same query with a mastercode2 condition added to each part.
            If ReportFilters(0) = "N" Then

                ' netqty and netamt come from the outer query, whose WHERE takes both vchtype 9
                ' and vchtype 3 lines, so each is one combined sum across the two. Each scalar
                ' subquery that follows returns its own single value, independent of the outer
                ' rows.
                FinalQuery = "select sum(v145) as netqty,sum(v11) as netamt "

                ' Grouping by vchcode in the inner query yields one row per voucher, so the outer
                ' count is the number of distinct vchtype 9 vouchers in the range, not the number
                ' of lines. For example, two lines on one voucher plus one line on another count
                ' as 2.
                FinalQuery = FinalQuery & ",(select  count(vchcode) as cnt  from  ( select  vchcode from tran2 where mastercode1 in (" & tmpMasterCl & ") and vchtype=9 and " _
                                        & "trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " group by vchcode)) as salesvch"

                FinalQuery = FinalQuery & ",(select  count(vchcode) as cnt  from  ( select  vchcode from tran2 where mastercode1 in (" & tmpMasterCl & ") and vchtype=3 and " _
                                        & "trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " group by vchcode)) as salesreturnvch "

                ' The sales quantity is the vchtype 9 sum of v145 with its sign reversed, while
                ' the return quantity below keeps the stored sign. If vchtype 9 lines sum to -10
                ' and vchtype 3 lines to 3, salesqty is 10, sreturnqty is 3 and the outer netqty
                ' is -7.
                FinalQuery = FinalQuery & ",(select sum(v145 * -1)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and vchtype=9 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as salesqty "
                FinalQuery = FinalQuery & ",(select sum(v11)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and vchtype=9 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as salesamt"

                FinalQuery = FinalQuery & ",(select sum(v145)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and vchtype=3 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as sreturnqty"
                FinalQuery = FinalQuery & ",(select sum(v11)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and vchtype=3 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as sreturnamt"

                ' The GST subquery takes the vchtypes that match the mode: both for the combined
                ' and nett modes, and only 9 or only 3 for the one-sided modes. Filter 9 is
                ' expected to be one of the four mode strings, since the gst field read after the
                ' query exists only when one of these branches adds it.
                If ReportFilters(9) = "Sales And Sales Return" Or ReportFilters(9) = "Nett Sale" Then
                    FinalQuery = FinalQuery & ",(select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in (" & tmpMasterCl & ")  and vchtype in (9,3) and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  ) as gst"
                ElseIf ReportFilters(9) = "Sales Only" Then
                    FinalQuery = FinalQuery & ",(select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in (" & tmpMasterCl & ")  and vchtype in (9) and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  ) as gst"
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    FinalQuery = FinalQuery & ",(select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in (" & tmpMasterCl & ")  and vchtype in (3) and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  ) as gst"
                End If

                FinalQuery = FinalQuery & " from tran2  "

                ' Both date bounds are inserted through FormatDateTime in general-date format, and
                ' both comparisons are inclusive.
                FinalQuery = FinalQuery & " where mastercode1 in (" & tmpMasterCl & ") and vchtype in (9,3) and trantype=1 and "
                FinalQuery = FinalQuery & " dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " "


            Else '*****************************************************

                Dim To_Master_Code As Long
                ' Looks up the code for the name in filter 1. Each tran2 condition in this branch
                ' then also requires mastercode2 to equal that code.
                To_Master_Code = MastObject.MasterName2Code(ReportFilters(1), 11, 0)

                FinalQuery = "select sum(v145) as netqty,sum(v11) as netamt "

                ' Same distinct-voucher count as in the other branch, limited to lines carrying
                ' the selected mastercode2.
                FinalQuery = FinalQuery & ",(select  count(vchcode) as cnt  from  ( select  vchcode from tran2 where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and vchtype=9 and " _
                                        & "trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " group by vchcode)) as salesvch"

                FinalQuery = FinalQuery & ",(select  count(vchcode) as cnt  from  ( select  vchcode from tran2 where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and vchtype=3 and " _
                                        & "trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " group by vchcode)) as salesreturnvch "

                FinalQuery = FinalQuery & ",(select sum(v145 * -1)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and vchtype=9 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as salesqty "
                FinalQuery = FinalQuery & ",(select sum(v11)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and vchtype=9 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as salesamt"

                FinalQuery = FinalQuery & ",(select sum(v145)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and vchtype=3 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as sreturnqty"
                FinalQuery = FinalQuery & ",(select sum(v11)  from tran2 where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and vchtype=3 and trantype=1 and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ") as sreturnamt"

                If ReportFilters(9) = "Sales And Sales Return" Or ReportFilters(9) = "Nett Sale" Then
                    ' gstsummary is filtered only by item, vchtype and date, so here its rows are
                    ' kept only when their vchcode appears on a tran2 line with the selected
                    ' mastercode2 and the same srno as the gstsummary row.
                    FinalQuery = FinalQuery & ",(select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in (" & tmpMasterCl & ") and vchcode in (select vchcode from tran2 where mastercode2=" & To_Master_Code & " and trantype=1 and srno=gstsummary.srno)   and vchtype in (9,3) and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  ) as gst"
                ElseIf ReportFilters(9) = "Sales Only" Then
                    FinalQuery = FinalQuery & ",(select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in (" & tmpMasterCl & ") and vchcode in (select vchcode from tran2 where mastercode2=" & To_Master_Code & " and trantype=1 and srno=gstsummary.srno)  and vchtype in (9) and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  ) as gst"
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    FinalQuery = FinalQuery & ",(select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in (" & tmpMasterCl & ") and vchcode in (select vchcode from tran2 where mastercode2=" & To_Master_Code & " and trantype=1 and srno=gstsummary.srno)  and vchtype in (3) and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & "  ) as gst"
                End If

                FinalQuery = FinalQuery & " from tran2  "

                ' Narrowed outer WHERE, so netqty and netamt cover only lines with this
                ' mastercode2.
                FinalQuery = FinalQuery & " where mastercode1 in (" & tmpMasterCl & ") and mastercode2=" & To_Master_Code & " and  vchtype in (9,3) and trantype=1 and "
                FinalQuery = FinalQuery & " dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " "

            End If


            RsTemp = New ADODB.Recordset
            ' An aggregate query without GROUP BY returns one row even when no lines match. In
            ' that case the sums come back NULL, and the checks below turn them into 0.
            RsTemp = DBQ.RunSqlQueryReturn(FinalQuery, 1)

            ' The net quantity is shown as a magnitude: the -7 from the example above becomes 7,
            ' and a positive sum is kept as it is.
            If IsDBNull(RsTemp.Fields("netqty").Value) = False Then
                If RsTemp.Fields("netqty").Value < 0 Then
                    netqty = CDbl(RsTemp.Fields("netqty").Value * -1)
                Else
                    netqty = CDbl(RsTemp.Fields("netqty").Value)
                End If
            Else
                netqty = 0
            End If

            ' Unlike the quantity, the net amount keeps the sign of the stored sum.
            If IsDBNull(RsTemp.Fields("netamt").Value) = False Then
                netamt = CDbl(RsTemp.Fields("netamt").Value)
            Else
                netamt = 0
            End If

            ' Each remaining field maps NULL to 0 in the same way, so every figure used below is a
            ' number even for a group with no lines in the range.
            If IsDBNull(RsTemp.Fields("salesvch").Value) = False Then
                salesvchcnt = CDbl(RsTemp.Fields("salesvch").Value)
            Else
                salesvchcnt = 0
            End If

            If IsDBNull(RsTemp.Fields("salesreturnvch").Value) = False Then
                sreturnvchcnt = CDbl(RsTemp.Fields("salesreturnvch").Value)
            Else
                sreturnvchcnt = 0
            End If

            If IsDBNull(RsTemp.Fields("salesqty").Value) = False Then
                salesqty = CDbl(RsTemp.Fields("salesqty").Value)
            Else
                salesqty = 0
            End If

            If IsDBNull(RsTemp.Fields("salesamt").Value) = False Then
                salesamt = CDbl(RsTemp.Fields("salesamt").Value)
            Else
                salesamt = 0
            End If

            If IsDBNull(RsTemp.Fields("sreturnqty").Value) = False Then
                sreturnqty = CDbl(RsTemp.Fields("sreturnqty").Value)
            Else
                sreturnqty = 0
            End If

            If IsDBNull(RsTemp.Fields("sreturnamt").Value) = False Then
                sreturnamt = CDbl(RsTemp.Fields("sreturnamt").Value)
            Else
                sreturnamt = 0
            End If

            If IsDBNull(RsTemp.Fields("gst").Value) = False Then
                gstamt = CDbl(RsTemp.Fields("gst").Value)
            Else
                gstamt = 0
            End If
            ' Closed per group, since a new recordset is opened for each group's query.
            RsTemp.Close()


            ' Cell index of the first figure column. Each written cell advances it by one, so
            ' cells line up with the columns added at the top.
            ColCounter = 2
            ' With filter 6 set to "Y", every group gets a row, including groups with no vouchers,
            ' whose figures are all 0.
            If ReportFilters(6) = "Y" Then

                ' Column 1 always holds the literal text Unit.
                RowStr(0) = CStr(RsMaster.Fields("nme").Value)
                RowStr(1) = "Unit"

                If ReportFilters(9) = "Sales And Sales Return" Then

                    ' Footer pattern used for every figure cell: a blank slot is seeded with 0,
                    ' the new value is added, and the sum is reformatted by ConvRupees to 2
                    ' decimals. The slot therefore always holds a formatted string that the next
                    ' group adds to.
                    RowStr(ColCounter) = ConvRupees(salesqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesqty, 2)
                    ColCounter = ColCounter + 1
                    RowStr(ColCounter) = ConvRupees(sreturnqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnqty, 2)
                    ColCounter = ColCounter + 1
                    RowStr(ColCounter) = ConvRupees(netqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netqty, 2)
                    ColCounter = ColCounter + 1
                    If ReportFilters(5) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(salesamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesamt, 2)
                        ColCounter = ColCounter + 1
                        RowStr(ColCounter) = ConvRupees(sreturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnamt, 2)
                        ColCounter = ColCounter + 1
                        RowStr(ColCounter) = ConvRupees(netamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netamt, 2)
                        ColCounter = ColCounter + 1

                        ' Average price is net amount over net quantity, or 0 when the quantity is
                        ' 0. For example, a net amount of 1400 over a net quantity of 7 gives 200.
                        If netqty = 0 Then avgprice = 0 Else avgprice = netamt / netqty
                        RowStr(ColCounter) = ConvRupees(avgprice, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        ' The footer for this column adds up each row's average, so two groups
                        ' averaging 200 and 150 leave 350 in the slot.
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                        ColCounter = ColCounter + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(gstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                        ColCounter = ColCounter + 1
                    End If
                    If ReportFilters(8) = "Y" Then
                        ' Voucher counts go into the row as plain numbers without ConvRupees,
                        ' while their footer totals are still passed through ConvRupees.
                        RowStr(ColCounter) = salesvchcnt
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesvchcnt, 2)
                        ColCounter = ColCounter + 1
                        RowStr(ColCounter) = sreturnvchcnt
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        ' Last cell of this layout, so ColCounter is not advanced.
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnvchcnt, 2)
                    End If

                ElseIf ReportFilters(9) = "Nett Sale" Then


                    ' Nett mode shows only the combined figures from the outer query, plus a
                    ' single sales-voucher count.
                    RowStr(ColCounter) = ConvRupees(netqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netqty, 2)
                    ColCounter = ColCounter + 1

                    If ReportFilters(5) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(netamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netamt, 2)
                        ColCounter = ColCounter + 1

                        If netqty = 0 Then avgprice = 0 Else avgprice = netamt / netqty
                        RowStr(ColCounter) = ConvRupees(avgprice, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                        ColCounter = ColCounter + 1

                    End If
                    If ReportFilters(7) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(gstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                        ColCounter = ColCounter + 1
                    End If
                    If ReportFilters(8) = "Y" Then
                        RowStr(ColCounter) = salesvchcnt
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesvchcnt, 2)
                        ColCounter = ColCounter + 1
                    End If
                ElseIf ReportFilters(9) = "Sales Only" Then


                    ' Sales Only uses the vchtype 9 figures. Its average is sales amount over
                    ' sales quantity, so 900 over 10 gives 90.
                    RowStr(ColCounter) = ConvRupees(salesqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesqty, 2)
                    ColCounter = ColCounter + 1
                    If ReportFilters(5) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(salesamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesamt, 2)
                        ColCounter = ColCounter + 1

                        If salesqty = 0 Then avgprice = 0 Else avgprice = salesamt / salesqty
                        RowStr(ColCounter) = ConvRupees(avgprice, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                        ColCounter = ColCounter + 1

                    End If
                    If ReportFilters(7) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(gstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                        ColCounter = ColCounter + 1
                    End If
                    If ReportFilters(8) = "Y" Then
                        RowStr(ColCounter) = salesvchcnt
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesvchcnt, 2)
                        ColCounter = ColCounter + 1
                    End If
                ElseIf ReportFilters(9) = "Sales Return Only" Then


                    ' Return Only uses the vchtype 3 figures and ends with the return voucher
                    ' count.
                    RowStr(ColCounter) = ConvRupees(sreturnqty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnqty, 2)
                    ColCounter = ColCounter + 1

                    If ReportFilters(5) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(sreturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnamt, 2)
                        ColCounter = ColCounter + 1

                        If sreturnqty = 0 Then avgprice = 0 Else avgprice = sreturnamt / sreturnqty
                        RowStr(ColCounter) = ConvRupees(avgprice, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                        ColCounter = ColCounter + 1

                    End If
                    If ReportFilters(7) = "Y" Then
                        RowStr(ColCounter) = ConvRupees(gstamt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                        ColCounter = ColCounter + 1
                    End If
                    If ReportFilters(8) = "Y" Then
                        RowStr(ColCounter) = sreturnvchcnt
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnvchcnt, 2)
                    End If
                End If

                ' The tag is a handler key, the group name and then every filter value in index
                ' order, each followed by a semicolon, so the row carries everything needed to
                ' reopen the same selection.
                LVItem = New ListViewItem(RowStr)
                LVItem.Tag = "onclickItemWiseGrpDateRangeSaleAnalysis;" & RsMaster("nme").Value & ";"
                For cntr As Integer = 0 To ReportFilters.Count - 1
                    LVItem.Tag = LVItem.Tag & ReportFilters.Item(cntr) & ";"
                Next
                MastList.Items.Add(LVItem)
            Else
                ' When filter 6 is not "Y", groups without vouchers are left out. In the combined
                ' and nett modes a row is added when either voucher count is nonzero, so a group
                ' with only returns still appears. Sales Only and Return Only are handled by the
                ' separate block further down.
                If (salesvchcnt <> 0 Or sreturnvchcnt <> 0) And (ReportFilters(9) = "Sales And Sales Return" Or ReportFilters(9) = "Nett Sale") Then

                    RowStr(0) = CStr(RsMaster.Fields("nme").Value)
                    RowStr(1) = "Unit"

                    ' Same cell order and footer updates as the filter 6 branch above; ColCounter
                    ' is still 2 at this point.
                    If ReportFilters(9) = "Sales And Sales Return" Then
                        RowStr(ColCounter) = ConvRupees(salesqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesqty, 2)
                        ColCounter = ColCounter + 1
                        RowStr(ColCounter) = ConvRupees(sreturnqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnqty, 2)
                        ColCounter = ColCounter + 1
                        RowStr(ColCounter) = ConvRupees(netqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netqty, 2)
                        ColCounter = ColCounter + 1
                        If ReportFilters(5) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(salesamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesamt, 2)
                            ColCounter = ColCounter + 1
                            RowStr(ColCounter) = ConvRupees(sreturnamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnamt, 2)
                            ColCounter = ColCounter + 1
                            RowStr(ColCounter) = ConvRupees(netamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netamt, 2)
                            ColCounter = ColCounter + 1

                            If netqty = 0 Then avgprice = 0 Else avgprice = netamt / netqty
                            RowStr(ColCounter) = ConvRupees(avgprice, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                            ColCounter = ColCounter + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(gstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            RowStr(ColCounter) = salesvchcnt
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesvchcnt, 2)
                            ColCounter = ColCounter + 1
                            RowStr(ColCounter) = sreturnvchcnt
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnvchcnt, 2)
                        End If
                    ElseIf ReportFilters(9) = "Nett Sale" Then

                        ' As in the nett layout above, only the combined figures and the
                        ' sales-voucher count are written.
                        RowStr(ColCounter) = ConvRupees(netqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netqty, 2)
                        ColCounter = ColCounter + 1

                        If ReportFilters(5) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(netamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + netamt, 2)
                            ColCounter = ColCounter + 1

                            If netqty = 0 Then avgprice = 0 Else avgprice = netamt / netqty
                            RowStr(ColCounter) = ConvRupees(avgprice, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(gstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            RowStr(ColCounter) = salesvchcnt
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesvchcnt, 2)
                            ColCounter = ColCounter + 1
                        End If

                    End If
                    ' Built and tagged the same way as rows in the filter 6 branch.
                    LVItem = New ListViewItem(RowStr)
                    LVItem.Tag = "onclickItemWiseGrpDateRangeSaleAnalysis;" & RsMaster("nme").Value & ";"
                    For cntr As Integer = 0 To ReportFilters.Count - 1
                        LVItem.Tag = LVItem.Tag & ReportFilters.Item(cntr) & ";"
                    Next
                    MastList.Items.Add(LVItem)
                End If

                ' Sales Only needs a nonzero sales voucher count, and Return Only a nonzero return
                ' voucher count, so a group with activity only on the other side gets no row.
                If ReportFilters(9) = "Sales Only" Then
                    If salesvchcnt <> 0 Then
                        RowStr(0) = CStr(RsMaster.Fields("nme").Value)
                        RowStr(1) = "Unit"

                        ' ColCounter is still 2 here, since neither combined block above ran in
                        ' this mode.
                        RowStr(ColCounter) = ConvRupees(salesqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesqty, 2)
                        ColCounter = ColCounter + 1

                        If ReportFilters(5) = "Y" Then

                            RowStr(ColCounter) = ConvRupees(salesamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesamt, 2)
                            ColCounter = ColCounter + 1

                            If salesqty = 0 Then avgprice = 0 Else avgprice = salesamt / salesqty
                            RowStr(ColCounter) = ConvRupees(avgprice, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(gstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            RowStr(ColCounter) = salesvchcnt
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + salesvchcnt, 2)
                            ColCounter = ColCounter + 1
                        End If
                        LVItem = New ListViewItem(RowStr)
                        LVItem.Tag = "onclickItemWiseGrpDateRangeSaleAnalysis;" & RsMaster("nme").Value & ";"
                        For cntr As Integer = 0 To ReportFilters.Count - 1
                            LVItem.Tag = LVItem.Tag & ReportFilters.Item(cntr) & ";"
                        Next
                        MastList.Items.Add(LVItem)

                    End If
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    If sreturnvchcnt <> 0 Then
                        RowStr(0) = CStr(RsMaster.Fields("nme").Value)
                        RowStr(1) = "Unit"

                        ' Same cell order as the Return Only layout in the filter 6 branch.
                        RowStr(ColCounter) = ConvRupees(sreturnqty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnqty, 2)
                        ColCounter = ColCounter + 1
                        If ReportFilters(5) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(sreturnamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnamt, 2)
                            ColCounter = ColCounter + 1

                            If sreturnqty = 0 Then avgprice = 0 Else avgprice = sreturnamt / sreturnqty
                            RowStr(ColCounter) = ConvRupees(avgprice, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + avgprice, 2)
                            ColCounter = ColCounter + 1

                        End If
                        If ReportFilters(7) = "Y" Then
                            RowStr(ColCounter) = ConvRupees(gstamt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + gstamt, 2)
                            ColCounter = ColCounter + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            RowStr(ColCounter) = sreturnvchcnt
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = ConvRupees(Throw_Total_Footer(ColCounter) + sreturnvchcnt, 2)
                        End If

                        LVItem = New ListViewItem(RowStr)
                        LVItem.Tag = "onclickItemWiseGrpDateRangeSaleAnalysis;" & RsMaster("nme").Value & ";"
                        For cntr As Integer = 0 To ReportFilters.Count - 1
                            LVItem.Tag = LVItem.Tag & ReportFilters.Item(cntr) & ";"
                        Next
                        MastList.Items.Add(LVItem)


                    End If

                End If
            End If

            ' Moves on after the row is handled. An abort at the top of the loop leaves the
            ' remaining groups unprocessed and their totals out of the footer.
            RsMaster.MoveNext()
        End While
        ' Closed after the loop, whether it ended at EOF or through the abort flag.
        RsMaster.Close()

        ' Leaves the same final state as the early exit: both shared flags set and the progress
        ' bar hidden. DoEvents lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True 'THIS IS FLAG FOR ABORT REPROT
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub

    End Sub

End Class
