' Builds an item-wise GST sales summary in a ListView, with one row per item and one pair of
' columns (taxable amount, tax amount) for each IGST, CGST and SGST rate found in the period. A
' first union query collects the distinct positive rates per tax kind, and each becomes two column
' headings. A second union query sums amounts per item, rate and tax kind, ordered by item code.
' The row loop finds the target column by rebuilding the same heading text, so both label formats
' must stay identical. It reads and writes shared flags in AppGlobals (reportAbort, tmpentercnt,
' TempSelectedItem, Comp_UTState, Comp_CompanyDateType).
#Disable Warning BC42016, BC42017, BC42018, BC42019, BC42032, BC42105, BC42106, BC42107, BC42353, BC42354, BC42355, BC42356, BC42357
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read positionally: (0) is the mode (ONE, ALL, GROUP, SELECTED, CATEGORY),
    ''' (1) the group name, (2) the item or category name, (3) and (4) the from and to dates as text
    ''' that CDate must accept, and (5) a flag where "N" narrows the voucher types. ReportReload is
    ''' ByRef and is set True by a full build, so the caller sees that the report has been loaded.
    ''' </summary>
    Public Sub loadItmWiseSalesGSTSumM2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim reportcount As Long
        ' With the refresh box checked, a report that is already loaded is not rebuilt. The method
        ' only resets the shared flags and hides the progress bar, so the caller must set
        ' ReportReload back to False to force a new build.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If
        ' Set before any query runs, so a later call with RefreshReport checked takes the early
        ' exit above even if this build aborts part way.
        ReportReload = True
        LableHading.Text = "Item Wise Sales Gst Summary"
        ' Both items and columns are removed because the column set depends on which tax rates
        ' occur in the chosen period and can differ between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Uncheck_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim tmp_Item_Group As String
        ' GroupTree's result is placed inside an IN list and followed by " -1" as the last entry,
        ' so it must be either empty or a comma-terminated list of item codes for the SQL to
        ' parse.
        If ReportFilters(0) = "GROUP" Then
            tmp_Item_Group = GroupTree(ReportFilters(1))
        Else
            tmp_Item_Group = ""
        End If
        Dim SqlStr As String = ""

        Dim rsListHead As ADODB.Recordset
        Dim I As Integer
        Dim rowcount As Integer
        Dim HeadTempArr() As String
        Dim TotalArr() As String
        Dim TotalCount As Integer
        Dim CurrentCode As Long
        Dim Temp_rowcount As Integer
        Dim rsListData As ADODB.Recordset

        ' The heading query unions three selects tagged RecType 1 (IGST), 2 (CGST) and 3 (SGST),
        ' each grouping by its rate so each positive rate appears once per tax kind. The union's
        ' column names come from the first select, so the rate is read as per1 for every kind.
        If ReportFilters(0) = "ONE" Then
            ' When ReportFilters(5) is "N", only vchtype 9 is counted. Any other value also
            ' includes vchtype 3. The same choice is repeated in every mode of both queries, so
            ' headings and data always cover the same vouchers.
            If ReportFilters(5) = "N" Then
                ' The item name is turned into a code by MasterName2Code and inserted unquoted, so
                ' the lookup must return a numeric text for the SQL to be valid.
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9)  "
                ' Both date bounds are inclusive. CDate throws on text it cannot parse, before any
                ' query runs.
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "

                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                ' The ordering by RecType, then rate, fixes the column order: all IGST rates
                ' ascending, then CGST, then SGST.
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "

            Else
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "


                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "


            End If


        ElseIf ReportFilters(0) = "ALL" Then
            ' ALL mode applies no item filter, so every item with a positive rate in the period
            ' adds to the set of columns.
            If ReportFilters(5) = "N" Then
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "


                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0 and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "
            Else
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "


                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0 and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "
            End If

        ElseIf ReportFilters(0) = "GROUP" Then
            ' GROUP mode limits rows to the item codes produced by GroupTree, closed with " -1" as
            ' described where tmp_Item_Group is built.
            If ReportFilters(5) = "N" Then
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "
                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0  and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "
            Else
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "
                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0  and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "
            End If
        ElseIf ReportFilters(0) = "SELECTED" Then
            If ReportFilters(5) = "N" Then
                ' AppGlobals.TempSelectedItem is inserted unchanged into the IN list. It must
                ' already be a non-empty, comma-separated list of item codes.
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "
                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0  and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + "group by SGSTPer  order by rectype,per1 "
            Else
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9,3) "
                SqlStr = SqlStr & "and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "
                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0  and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "
            End If

        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' CATEGORY mode selects items through a subquery on mastercategory, matching catecode
            ' against the code MasterName2Code returns for the category name in ReportFilters(2).
            If ReportFilters(5) = "N" Then
                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9)  "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "

                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "
            Else

                SqlStr = "  select  1 as RecType, igstper as per1 from gstsummary    where  igstper>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by igstper   "

                SqlStr = SqlStr + " Union All    select 2 as RecType,CGSTPer  from gstsummary    where  CGSTPer>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by CGSTPer   "

                SqlStr = SqlStr + " Union All    select 3 as RecType ,SGSTPer  from gstsummary    where  SGSTPer>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9,3) "
                SqlStr = SqlStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                SqlStr = SqlStr + " group by SGSTPer  order by rectype,per1 "

            End If


        End If
        rsListHead = New ADODB.Recordset
        ' The recordset created on the previous line is replaced by the one RunSqlQueryReturn
        ' returns. The rest of the method relies on RecordCount giving the real row count.
        rsListHead = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        rowcount = 0
        Temp_rowcount = 0
        ' ReDim takes an upper bound, so with n heading rows HeadTempArr holds 2n+1 slots. Two are
        ' filled per rate, and the extra last slot stays empty and is skipped when columns are
        ' added.
        ReDim HeadTempArr(rsListHead.RecordCount * 2)
        ReDim TotalArr(rsListHead.RecordCount)
        TotalCount = 0
        ' With no rates in the period, the loop is skipped and only the Item Name column is
        ' created later.
        If rsListHead.RecordCount > 0 Then
            For loopCount As Integer = 0 To rsListHead.RecordCount - 1
                ' Each rate row fills two adjacent heading slots. For example, rows (1,18), (2,9)
                ' and (3,9) give headings "IGST Taxable amt @ 18 %", "IGST Tax amt @ 18 %", then
                ' the CGST 9 pair and the SGST 9 pair.
                If rsListHead.Fields("RecType").Value = 1 Then
                    HeadTempArr(rowcount) = "IGST Taxable amt @ " & rsListHead.Fields("per1").Value & " %"
                    HeadTempArr(rowcount + 1) = "IGST Tax amt @ " & rsListHead.Fields("per1").Value & " %"
                    TotalArr(Temp_rowcount) = rsListHead.Fields("per1").Value & "-" & rsListHead.Fields("rectype").Value
                    TotalCount = TotalCount + 1
                ElseIf rsListHead.Fields("RecType").Value = 2 Then
                    HeadTempArr(rowcount) = "CGST Taxable amt @ " & rsListHead.Fields("per1").Value & " %"
                    HeadTempArr(rowcount + 1) = "CGST Tax amt @ " & rsListHead.Fields("per1").Value & " %"
                    TotalArr(Temp_rowcount) = rsListHead.Fields("per1").Value & "-" & rsListHead.Fields("rectype").Value
                    TotalCount = TotalCount + 1

                ElseIf rsListHead.Fields("RecType").Value = 3 Then
                    ' For a company flagged as a union territory, the state tax columns are
                    ' labelled UTSGST. The row loop tests the same flag, so its lookup text
                    ' matches these headings.
                    If AppGlobals.Comp_UTState = True Then
                        HeadTempArr(rowcount) = "UTSGST Taxable amt @ " & rsListHead.Fields("per1").Value & " %"
                        HeadTempArr(rowcount + 1) = "UTSGST Tax amt @ " & rsListHead.Fields("per1").Value & " %"
                        TotalArr(Temp_rowcount) = rsListHead.Fields("per1").Value & "-" & rsListHead.Fields("rectype").Value
                        TotalCount = TotalCount + 1
                    Else
                        HeadTempArr(rowcount) = "SGST Taxable amt @ " & rsListHead.Fields("per1").Value & " %"
                        HeadTempArr(rowcount + 1) = "SGST Tax amt @ " & rsListHead.Fields("per1").Value & " %"
                        TotalArr(Temp_rowcount) = rsListHead.Fields("per1").Value & "-" & rsListHead.Fields("rectype").Value
                        TotalCount = TotalCount + 1
                    End If

                End If

                rsListHead.MoveNext()
                ' rowcount advances by two because each rate takes a taxable slot and a tax slot,
                ' while Temp_rowcount advances by one per rate.
                rowcount = rowcount + 2
                Temp_rowcount = Temp_rowcount + 1

            Next

        End If

        ' Column 0 holds the item name. Amount columns therefore start at index 1, which is where
        ' the row loop begins its search.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

        ' The loop stops at Length - 2 to leave out the unused last slot. In the three-rate
        ' example, slots 0 to 5 become columns 1 to 6, so the list has seven columns.
        For I = 0 To HeadTempArr.Length - 2
            MastList.Columns.Add(HeadTempArr(I), 200, HorizontalAlignment.Right)
        Next

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' This text is immediately replaced by one of the two formats below and is never shown.
        Lbl_Header2.Text = "From : " & ReportFilters(3) & " To : " & ReportFilters(4)
        ' When the company uses the M_MITI date type, both dates are shown converted by ADToBS.
        ' Otherwise they are formatted as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = M_MITI Then
            Lbl_Header2.Text = "Date From : " & ADToBS(ReportFilters(3)) & " To : " & ADToBS(ReportFilters(4))
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' SELECTED mode sets no text on Lbl_Header3 here.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header3.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header3.Text = "All Items"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header3.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header3.Text = "Category Name : " & ReportFilters(2)
        End If

        ' The upper bound equals HeadTempArr.Length, so TempArr has one slot per column plus one
        ' spare. This covers the index tmpcount1 + 1 written for the last taxable column.
        Dim TempArr(HeadTempArr.Length) As String
        Dim MastListItemTarget As New ListViewItem
        Dim tempStr As String
        Dim PrevCode As String

        tempStr = ""
        ' The data query repeats the heading query's filters but groups by item as well as rate.
        ' Each row carries the item code, the item name from master1, the rate as per1, the summed
        ' tax as taxva and the summed taxable amount as taxable.
        If ReportFilters(0) = "ONE" Then
            If ReportFilters(5) = "N" Then
                ' As in the heading query, the union takes its column names from this first
                ' select. The CGST and SGST selects leave their sums unnamed but are still read as
                ' taxva and taxable.
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr += " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                ' Ordering by itemcode keeps all rows of one item together. The row loop relies on
                ' this, because it emits an item's row as soon as a different item code appears.
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"

            Else
                tempStr = " select  1 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname , igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "

                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by cgstper ,itemcode  "

                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode= " & MasterData.MasterName2Code(ReportFilters(2), 6) & " and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"

            End If
        ElseIf ReportFilters(0) = "ALL" Then
            If ReportFilters(5) = "N" Then
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and vchtype in (9) "
                tempStr = tempStr & "and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr += "group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            Else
                tempStr = " select  1 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname , igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            End If

        ElseIf ReportFilters(0) = "GROUP" Then
            If ReportFilters(5) = "N" Then
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr += " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            Else
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode in (" & tmp_Item_Group & " -1) and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            End If

        ElseIf ReportFilters(0) = "SELECTED" Then
            If ReportFilters(5) = "N" Then
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            Else
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + "  group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode in (" & AppGlobals.TempSelectedItem & ") and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            End If

        ElseIf ReportFilters(0) = "CATEGORY" Then
            If ReportFilters(5) = "N" Then
                tempStr = " select  1 as rectype, itemcode ,(select name from master1 where code =gstsummary.itemcode  ) as itmname, igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            Else
                tempStr = " select  1 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname , igstper as per1,sum(igstamt) as taxva,sum(taxamt) as taxable  from gstsummary where igstper <>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by igstper ,itemcode "
                tempStr = tempStr + " union all  select  2 as rectype,itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,cgstper as per1 ,sum(cgstamt),sum(taxamt)  from gstsummary where cgstper <>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by cgstper ,itemcode  "
                tempStr = tempStr + " union all  select   3 as rectype, itemcode,(select name from master1 where code =gstsummary.itemcode  ) as itmname,sgstper as per1 ,sum(sgstamt),sum(taxamt)  from gstsummary where sgstper <>0 and itemcode in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121) & ") and vchtype in (9,3) "
                tempStr = tempStr & " and dated >= " & Date2StrQ(CDate(ReportFilters(3))) & " and  dated <= " & Date2StrQ(CDate(ReportFilters(4))) & " "
                tempStr = tempStr + " group by sgstper ,itemcode   order by itemcode , rectype"
            End If

        End If

        ' PrevCode keeps the name of the last row read so the final item's Tag can be built after
        ' the recordset is exhausted.
        PrevCode = ""
        ' This large value marks that no item has been read yet. The loop tests for it so the
        ' first row neither adds an empty item nor clears TempArr.
        CurrentCode = 999999999999999999
        rsListData = New ADODB.Recordset
        rsListData = QueryExecutor.RunSqlQueryReturn(tempStr, 1)
        ' reportcount starts at 1 so the last row sets the bar to 100. With 4 rows the bar shows
        ' 25, 50, 75 and 100.
        reportcount = 1
        While rsListData.EOF = False
            ' Nothing in this method sets reportAbort to False, and ReportEnd sets it True. A
            ' caller must clear it before calling, or the loop stops on its first row and leaves
            ' the list with columns only.
            If AppGlobals.reportAbort = True Then
                GoTo ReportEnd
            End If
            PrgressBar.Value = (reportcount / rsListData.RecordCount) * 100
            reportcount = reportcount + 1
            ' On a further row of the pending item, CurrentCode is set to -850 so the fill block
            ' below runs again without TempArr being cleared, and that block restores the item
            ' code. This relies on -850 never being a real item code. Trace: rows (item 5, CGST
            ' 9), (5, SGST 9), (7, IGST 18). Row 1 fills item 5. Row 2 adds SGST amounts to the
            ' same array. Row 3 adds item 5's row, clears the array and starts item 7.
            If CurrentCode <> 999999999999999999 And CurrentCode = rsListData.Fields("itemcode").Value Then
                CurrentCode = -850
            ElseIf CurrentCode <> 999999999999999999 Then
                MastList.Items.Add(MastListItemTarget)
                For Temp_rowcount = 0 To HeadTempArr.Length
                    TempArr(Temp_rowcount) = ""
                Next
            End If

            ' The item name is rewritten on every row of an item. Only the matching rate's pair of
            ' cells changes, so amounts from earlier rows of the same item stay in place.
            If CurrentCode = 999999999999999999 Or CurrentCode <> rsListData.Fields("itemcode").Value Then
                CurrentCode = rsListData.Fields("itemcode").Value
                TempArr(0) = rsListData.Fields("itmname").Value

                ' Every amount column is scanned, and a cell pair is written only where the
                ' heading text equals the text rebuilt from this row's tax kind and rate.
                For tmpcount1 As Integer = 1 To MastList.Columns.Count - 1
                    ' The match targets the taxable column, and the tax amount goes into the next
                    ' column, relying on the two headings being added side by side. For a CGST 9
                    ' row with taxable 1000 and tax 90, the sums land in columns 3 and 4 of the
                    ' three-rate example.
                    If rsListData.Fields("rectype").Value = 1 AndAlso MastList.Columns(tmpcount1).Text = "IGST Taxable amt @ " & rsListData.Fields("per1").Value & " %" Then
                        TempArr(tmpcount1) = FormatAmount(rsListData.Fields("taxable").Value, 2)
                        TempArr(tmpcount1 + 1) = FormatAmount(rsListData.Fields("taxva").Value, 2)
                    End If
                    If rsListData.Fields("rectype").Value = 2 AndAlso MastList.Columns(tmpcount1).Text = "CGST Taxable amt @ " & rsListData.Fields("per1").Value & " %" Then
                        TempArr(tmpcount1) = FormatAmount(rsListData.Fields("taxable").Value, 2)
                        TempArr(tmpcount1 + 1) = FormatAmount(rsListData.Fields("taxva").Value, 2)
                    End If
                    ' The SGST lookup must use the same UT flag as the headings. With the flag
                    ' switched between the two loops, no SGST amounts would find a column.
                    If AppGlobals.Comp_UTState = True Then
                        If rsListData.Fields("rectype").Value = 3 AndAlso MastList.Columns(tmpcount1).Text = "UTSGST Taxable amt @ " & rsListData.Fields("per1").Value & " %" Then
                            TempArr(tmpcount1) = FormatAmount(rsListData.Fields("taxable").Value, 2)
                            TempArr(tmpcount1 + 1) = FormatAmount(rsListData.Fields("taxva").Value, 2)
                        End If
                    Else
                        If rsListData.Fields("rectype").Value = 3 AndAlso MastList.Columns(tmpcount1).Text = "SGST Taxable amt @ " & rsListData.Fields("per1").Value & " %" Then
                            TempArr(tmpcount1) = FormatAmount(rsListData.Fields("taxable").Value, 2)
                            TempArr(tmpcount1 + 1) = FormatAmount(rsListData.Fields("taxva").Value, 2)
                        End If
                    End If
                Next


            End If
            If CurrentCode <> rsListData.Fields("itemcode").Value Then
                MastList.Items.Add(MastListItemTarget)
                For Temp_rowcount = 0 To HeadTempArr.Length
                    TempArr(Temp_rowcount) = ""
                Next
            End If

            ' The pending item is rebuilt from TempArr after every row, so it always holds all
            ' rows read so far for the current item. It is added only when the next item code
            ' appears or after the loop ends.
            MastListItemTarget = New ListViewItem(TempArr)
            ' Tag holds a semicolon-separated record: a fixed report key, the item name, the from
            ' date, the to date and the voucher flag, each followed by a semicolon.
            MastListItemTarget.Tag = "SaleRegItmWiseSalesGSTSumM;" & rsListData.Fields("itmname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
            ' Only the last value matters. It becomes the item name in the final row's Tag after
            ' the loop.
            PrevCode = rsListData.Fields("itmname").Value
            rsListData.MoveNext()
        End While

        ' The last item is never closed inside the loop, so its row is added here. When the query
        ' returns no rows, no row is added.
        If CurrentCode <> 999999999999999999 Then
            MastListItemTarget = New ListViewItem(TempArr)
            ' PrevCode is used because the recordset is at EOF here and its fields can no longer
            ' be read.
            MastListItemTarget.Tag = "SaleRegItmWiseSalesGSTSumM;" & PrevCode & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
            MastList.Items.Add(MastListItemTarget)
        End If


        ' TempArr is cleared so no amounts from the last item are left in the shared array after
        ' the report is built.
        For Temp_rowcount = 0 To HeadTempArr.Length
            TempArr(Temp_rowcount) = ""
        Next
' Early exit, abort and normal completion all reach this label, so the report flags are set to
' True and the progress bar is hidden on each of those paths.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending messages so the hidden progress bar and the
        ' filled list repaint before control returns to the caller.
        Application.DoEvents()
    End Sub
End Class
#Enable Warning BC42016, BC42017, BC42018, BC42019, BC42032, BC42105, BC42106, BC42107, BC42353, BC42354, BC42355, BC42356, BC42357
