' Builds a physical-stock comparison report in a ListView: it sums the PST entries (voucher type
' 36) recorded in a date range and compares them with each item's book stock as of a separate
' stock date. Rows are grouped by item, location, up to five inventory parameters and bcn. One SQL
' query through ADODB does the grouping, the book-stock sums and the latest prices. The VB loop
' then turns each record into a row, adds numeric columns into the caller's footer-total array and
' stores a semicolon-separated Tag on rows whose main-unit difference is nonzero. The report
' widgets and ReportFilters come from the caller, and AppGlobals flags coordinate aborting and
' reloading.
Imports ADODB
Imports System.Data.SQLite
Partial Public Class MixReport

    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the changes: ReportReload is set here, and
    ''' Throw_Total_Footer keeps running per-column totals that this method only adds to.
    ''' ReportFilters is read by position: 0 and 1 are the PST date range, 2 is the stock date, 4 is
    ''' the master1 column spliced in as the item name, 5 and 6 switch the Location and Group
    ''' columns on, 7 keeps zero-difference rows, 8 to 10 select locations, and 11 picks the stock
    ''' units.
    ''' </summary>
    Public Sub LoadPSTSummaryWithStock_UBCWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between DisplayDate and a fixed
        ' dd-MM-yyyy format for the header dates.
        Const cDateType As String = CompanyDateTypeAD
        ' Shared master service, used to turn a location name into a code for the SQL filter and
        ' each parameter code into its display name.
        Dim mbuss As GALRAZO.MasterService = AppGlobals.MasterData
        ' One-based count of processed records, used only to drive the progress bar.
        Dim omini As Long
        ' When Refresh is ticked and a load has already been flagged, this call builds nothing and
        ' only stops the run. It sets reportAbort so a loop that is running exits, then hides the
        ' progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks a load as started, so the next call made with Refresh ticked takes the abort
            ' branch instead of rebuilding.
            ReportReload = True

            LableHading.Text = "PST Summary With Stock UBC Wise"
            ' Rows and columns are both cleared, because the column set depends on the current
            ' filters and settings and may differ from the previous run.
            MastList.Items.Clear()
            MastList.Refresh()
            MastList.Columns.Clear()


            ' These three flags decide which book-stock/difference column pairs are shown and
            ' filled. Main is on by default, so any unrecognised unit filter still gives the
            ' main-unit pair.
            Dim Stock1 As Boolean = True
            Dim Stock2 As Boolean = False
            Dim Stock3 As Boolean = False

            ' "All" always shows main, plus alternate and sub only when those units are enabled in
            ' InventorySettings. "Alternate" and "Sub" show only their own pair and turn main off.
            If ReportFilters.Item(11) = "All" Then
                Stock1 = True
                If InventorySettings.AltUnit = True Then
                    Stock2 = True
                End If
                If InventorySettings.SubUnit = True Then
                    Stock3 = True
                End If
            ElseIf ReportFilters.Item(11) = "Main" Then
                Stock1 = True

            ElseIf ReportFilters.Item(11) = "Alternate" Then
                Stock2 = True

                Stock1 = False
            ElseIf ReportFilters.Item(11) = "Sub" Then
                Stock3 = True
                Stock1 = False

            End If


            ' Column order here must match the order in which the row loop fills Values and
            ' advances Kloop, because cells are positional. Adding or moving a column means
            ' changing both places.
            MastList.Columns.Add("Item Name", 220, HorizontalAlignment.Center)

            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Group", 150, HorizontalAlignment.Center)
            End If

            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Location", 150, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("UBC", 100, HorizontalAlignment.Left)
            ' One column per configured inventory parameter, up to five. Any other count adds no
            ' parameter columns, and the row loop then also skips parameter cells, so the two stay
            ' aligned.
            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)

            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Left)
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.ParaCaption5, 100, HorizontalAlignment.Left)
            End If

            ' The PST quantity column always shows the main-unit quantity, whichever units are
            ' selected, and its Unit column always shows the main unit name.
            MastList.Columns.Add("PST Stock", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Each enabled unit adds a pair: book stock, then PST minus book stock. The row loop
            ' writes the same pairs in the same order.
            If Stock1 = True Then
                MastList.Columns.Add("Book Stock (Main)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Difference (Main)", 100, HorizontalAlignment.Right)
            End If
            If Stock2 = True Then
                MastList.Columns.Add("Book Stock (Alt)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Difference (Alt)", 100, HorizontalAlignment.Right)
            End If
            If Stock3 = True Then
                MastList.Columns.Add("Book Stock (Sub)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Difference (Sub)", 100, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            ' Hands the list to the shared sort helper under a report-specific key, before any
            ' rows are added.
            ListViewSort("PSTSummaryWithStock", MastList)

            ' Twenty-one slots; the widest row is item, group, location, UBC, five parameters, PST
            ' quantity, unit and three stock pairs, which is 17 cells, so the array is always
            ' large enough.
            Dim Values(20) As String

            ' The same date-format choice is made for the PST range and for the stock date.
            If AppGlobals.Comp_CompanyDateType = cDateType Then
                Lbl_Header2.Text = "Date From : " & DisplayDate(CDate(ReportFilters.Item(0))) & " To : " & DisplayDate(CDate(ReportFilters.Item(1)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            End If


            If AppGlobals.Comp_CompanyDateType = cDateType Then
                Lbl_Header4.Text = "Stock Date : " & DisplayDate(CDate(ReportFilters.Item(2)))
            Else
                Lbl_Header4.Text = "Stock Date : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            ' The location header text follows filter 8. The same four values choose the
            ' mastercode1 condition in the SQL below, so header and data match.
            If ReportFilters.Item(8) = "ONE" Then
                Lbl_Header5.Text = "Location : " & ReportFilters.Item(10)
            ElseIf ReportFilters.Item(8) = "ALL" Then
                Lbl_Header5.Text = "All Location"
            ElseIf ReportFilters.Item(8) = "GROUP" Then
                Lbl_Header5.Text = "Location Category : " & ReportFilters.Item(9)
            ElseIf ReportFilters.Item(8) = "SELECTED" Then
                Lbl_Header5.Text = "Selected Location"
            End If

            ' Starts at 1 so that the first record already moves the bar off zero.
            omini = 1
            Dim itmlist As ListViewItem
            Dim SQry As String
            Dim rsRecordset As New Recordset
            ' The inner query groups PST entries. The column taken from master1 as Iname is
            ' whatever text ReportFilters(4) holds, inserted directly into the SQL.
            SQry = " select * from (select itemcode,(select top 1 " & ReportFilters.Item(4) & " from master1 where code=itemparameterdetails.itemcode) as Iname"

            SQry = SQry & ",(select top 1 parentgrp from master1 where code=itemparameterdetails.itemcode) as grpcode"
            ' grpcode is the item's parent group code, kept for the outer filter and the row Tag.
            ' grp is that group's name, shown in the Group column.
            SQry = SQry & ",(select top 1 m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=itemparameterdetails.itemcode)) as grp"

            SQry = SQry & ",mastercode1,(select top 1 name from master1 where code=itemparameterdetails.mastercode1) as MCname"
            SQry = SQry & ",para1,para2,para3,para4,para5,bcn"
            ' PST quantities per group key, in main, alternate and sub units. These are the
            ' physical counts that book stock is compared with.
            SQry = SQry & ",sum(mainqty) as PSTMStk,sum(altqty) as PSTAStk,sum(subqty) as PSTSStk"

            ' master1.v1 of the item is the main unit code; its name comes from the master with
            ' that code. v4 and v8 are used the same way below for alternate and sub units.
            SQry = SQry & ",(select top 1 v1 from master1 where code=itemparameterdetails.itemcode) as MUnitcode"
            SQry = SQry & ",(select top 1 m1.name from master1 as m1 where m1.code in (select v1 from master1 where code=itemparameterdetails.itemcode)) as MUnit"
            ' Book stock is split into two correlated sums over every row of itemparameterdetails
            ' with the same item, location, five parameters and bcn. This one covers voucher types
            ' 2, 3, 9 and 10 and leaves out AdjRecType 25 and 8. The VB loop adds the two sums
            ' together.
            SQry = SQry & ",(select sum(t2.mainqty) from itemparameterdetails as t2 "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "

            ' Book stock counts every matching entry up to and including the stock date,
            ' ReportFilters(2), independent of the PST date range. Voucher type 36 is in neither
            ' type list, so the PST entries themselves never count as book stock.
            SQry = SQry & "  and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & "   ) as Mstockqty"

            ' Second part of main-unit book stock, over the other voucher-type list and with no
            ' AdjRecType exclusion.
            SQry = SQry & ",(select sum(t2.mainqty) from itemparameterdetails as t2   "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (11,4,8,5,6,7,40,41,0) "

            SQry = SQry & "  and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & "   ) as Mstockqty1 "

            ' The alternate-unit book stock repeats the two main-unit sums with altqty in place of
            ' mainqty.
            SQry = SQry & ",(select top 1 v4 from master1 where code=itemparameterdetails.itemcode) as Aunitcode"
            SQry = SQry & ",(select top 1 m1.name from master1 as m1 where m1.code in (select   v4 from master1 where code=itemparameterdetails.itemcode)) as AUnit"
            SQry = SQry & ",(select sum(t2.altqty) from itemparameterdetails as t2  "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "
            SQry = SQry & "  and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & "   ) as Astockqty"

            SQry = SQry & ",(select sum(t2.altqty) from itemparameterdetails as t2 "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (11,4,8,5,6,7,40,41,0) "

            SQry = SQry & "  and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & "  ) as Astockqty1 "

            ' The sub-unit book stock repeats the same two sums with subqty.
            SQry = SQry & ",(select top 1 v8 from master1 where code=itemparameterdetails.itemcode) as SUnitcode"
            SQry = SQry & ",(select top 1 m1.name from master1 as m1 where m1.code in (select v8 from master1 where code=itemparameterdetails.itemcode)) as SUnit"
            SQry = SQry & ",(select sum(t2.subqty) from itemparameterdetails as t2   "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (2,3,9,10) and t2.AdjRecType not in (25,8) "

            SQry = SQry & "  and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & "   ) as Sstockqty"

            SQry = SQry & ",(select sum(t2.subqty) from itemparameterdetails as t2 "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (11,4,8,5,6,7,40,41,0) "

            SQry = SQry & "  and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & "   ) as Sstockqty1 "


            ' Sale price 1 from the most recent entry, up to the stock date, of voucher types 0,
            ' 2, 4, 6 or 8 with the same group key. It is used only in the row Tag.
            SQry = SQry & ",(select top 1 saleprice1 from itemparameterdetails as t2 "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (0,2,4,6,8) "

            SQry = SQry & " and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            ' Grouping by price and date, then sorting by date descending, makes top 1 return a
            ' price from the latest date. When one date has several different prices, which of
            ' them comes first is not fixed by this ordering.
            SQry = SQry & " group by saleprice1,vchdate order by vchdate desc) as Sp1 "
            SQry = SQry & ",(select top 1 saleprice2 from itemparameterdetails as t2  "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (0,2,4,6,8) "

            SQry = SQry & " and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & " group by saleprice2,vchdate order by vchdate desc) as Sp2 "
            SQry = SQry & ",(select top 1 saleprice3 from itemparameterdetails as t2 "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (0,2,4,6,8)"
            SQry = SQry & " and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & " group by saleprice3,vchdate order by vchdate desc) as Sp3 "

            ' MRP is chosen the same way as the three sale prices.
            SQry = SQry & ",(select top 1 MRP from itemparameterdetails as t2  "
            SQry = SQry & " where t2.itemcode=itemparameterdetails.itemcode "
            SQry = SQry & " and t2.mastercode1=itemparameterdetails.mastercode1 and t2.para1=itemparameterdetails.para1 "
            SQry = SQry & " and t2.para2=itemparameterdetails.para2 and t2.para3=itemparameterdetails.para3 "
            SQry = SQry & " and t2.para4=itemparameterdetails.para4 and t2.para5=itemparameterdetails.para5 "
            SQry = SQry & " and t2.bcn=itemparameterdetails.bcn "
            SQry = SQry & " and t2.vchtype in (0,2,4,6,8) "

            SQry = SQry & " and t2.vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(2)), 0, False) & " "
            SQry = SQry & " group by MRP,vchdate order by vchdate desc) as mrp "
            ' Only PST entries (voucher type 36) inside the from/to range form the groups, so an
            ' item with book stock but no PST entry in the range never appears.
            SQry = SQry & " from itemparameterdetails where vchtype=36 "
            SQry = SQry & "  and vchdate >=   " & FromDateEng(CDate(ReportFilters.Item(0)), 0, False) & "  " & "  and vchdate <=   " & FromDateEng(CDate(ReportFilters.Item(1)), 0, False) & "  "
            ' Limits items to item masters (mastertype 6) with this combination of b5 to b8 flags.
            SQry = SQry & " and itemcode in (select code from master1 where b5=0 and b6<>0 and b7=0 and b8=0 and mastertype=6)"
            ' "ONE" filters on the code of the named location; the value 11 passed to
            ' MasterName2Code is used as given. "ALL" adds no condition, and an unknown mode also
            ' adds none.
            If ReportFilters.Item(8) = "ONE" Then
                SQry = SQry & " and mastercode1=" & mbuss.MasterName2Code(CStr(ReportFilters.Item(10)), 11, 0) & " "
            ElseIf ReportFilters.Item(8) = "ALL" Then
                SQry = SQry & ""
            ElseIf ReportFilters.Item(8) = "GROUP" Then
                ' The list text returned by GrpCode is followed directly by -1 inside the IN list.
                SQry = SQry & " and mastercode1 in (" & GrpCode(CStr(ReportFilters.Item(9))) & "-1)"
            ElseIf ReportFilters.Item(8) = "SELECTED" Then
                ' Uses a comma-separated location list prepared earlier in
                ' AppGlobals.TempSelectedMC.
                SQry = SQry & " and mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' This grouping defines one report row: item, location, five parameters and bcn. The
            ' outer query then keeps only rows whose item group is a mastertype 5 master with b7
            ' nonzero and V21 zero.
            SQry = SQry & " group by itemcode,mastercode1,para1,para2,para3,para4,para5,bcn ) as v where   grpcode in (select code from master1 where b7<>0 and V21=0 and mastertype=5)"

            ' The second argument to RunSqlQueryReturn is passed through unchanged. An empty
            ' result is already at EOF, so the loop below is skipped.
            rsRecordset = QueryExecutor.RunSqlQueryReturn(SQry, 1)

            While rsRecordset.EOF = False
                ' Stops row building when the abort flag is set, for example by the Refresh branch
                ' above. The rows added so far stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' With 4 records the bar shows 25, 50, 75 and 100 on the four passes, because
                ' omini is raised only after the value is set.
                PrgressBar.Value = (omini / rsRecordset.RecordCount) * 100
                omini = omini + 1
                ' Cells are reset for each record, so a null field leaves an empty cell instead of
                ' the previous row's value.
                Values(0) = ""
                Values(1) = ""
                Values(2) = ""
                Values(3) = ""
                Values(4) = ""
                Values(5) = ""
                Values(6) = ""
                Values(7) = ""
                Values(8) = ""
                Values(9) = ""
                Values(10) = ""
                Values(11) = ""
                Values(12) = ""
                Values(13) = ""
                Values(14) = ""
                Values(15) = ""
                Values(16) = ""
                Values(17) = ""
                Values(18) = ""
                Values(19) = ""
                ' Kloop is the current column index. It moves one step per shown column, so it
                ' also indexes Throw_Total_Footer for the same column.
                Dim Kloop As Integer = 0
                Dim pMainQty As Double = 0
                Dim pAltQty As Double = 0
                Dim pSubQty As Double = 0

                Dim MStock As Double = 0
                Dim AStock As Double = 0
                Dim SStock As Double = 0

                Dim DiffMStock As Double = 0
                Dim DiffAStock As Double = 0
                Dim DiffSStock As Double = 0

                ' Null sums are treated as zero, for example when a unit has no quantity stored.
                If Not IsDBNull(rsRecordset.Fields("PSTMStk").Value) Then
                    pMainQty = rsRecordset.Fields("PSTMStk").Value
                End If

                If Not IsDBNull(rsRecordset.Fields("PSTAStk").Value) Then
                    pAltQty = rsRecordset.Fields("PSTAStk").Value
                End If
                If Not IsDBNull(rsRecordset.Fields("PSTSStk").Value) Then
                    pSubQty = rsRecordset.Fields("PSTSStk").Value
                End If
                ' Book stock is the sum of the two voucher-type groups. For example, Mstockqty 40
                ' and Mstockqty1 -15 give MStock 25, and a null part counts as 0.
                If Not IsDBNull(rsRecordset.Fields("Mstockqty").Value) Then
                    MStock = MStock + rsRecordset.Fields("Mstockqty").Value
                End If
                If Not IsDBNull(rsRecordset.Fields("Mstockqty1").Value) Then
                    MStock = MStock + rsRecordset.Fields("Mstockqty1").Value
                End If


                If Not IsDBNull(rsRecordset.Fields("Astockqty").Value) Then
                    AStock = AStock + rsRecordset.Fields("Astockqty").Value
                End If
                If Not IsDBNull(rsRecordset.Fields("Astockqty1").Value) Then
                    AStock = AStock + rsRecordset.Fields("Astockqty1").Value
                End If
                If Not IsDBNull(rsRecordset.Fields("Sstockqty").Value) Then
                    SStock = SStock + rsRecordset.Fields("Sstockqty").Value
                End If

                If Not IsDBNull(rsRecordset.Fields("Sstockqty1").Value) Then
                    SStock = SStock + rsRecordset.Fields("Sstockqty1").Value
                End If

                ' Difference is PST minus book. For example, a PST count of 20 against book stock
                ' 25 gives -5, a shortage of 5.
                DiffMStock = pMainQty - MStock
                DiffAStock = pAltQty - AStock
                DiffSStock = pSubQty - SStock

                ' A row is shown either when filter 7 asks for all rows or when the main-unit
                ' difference, rounded to 2 places, is nonzero. Alternate and sub differences never
                ' decide this.
                Dim tmpflg As Boolean = False
                If ReportFilters.Item(7) = "Y" Then
                    tmpflg = True
                Else
                    ' A nonzero Double converts to True, so -5 passes. A difference of 0.004
                    ' rounds to 0 and the row is dropped.
                    If CDbl(ERound(DiffMStock, 2)) Then
                        tmpflg = True
                    End If
                End If
                If tmpflg Then
                    If Not IsDBNull(rsRecordset.Fields("Iname").Value) Then
                        Values(Kloop) = rsRecordset.Fields("Iname").Value

                    End If
                    ' The index always moves even when the value is null, so later cells stay
                    ' under their own columns.
                    Kloop = Kloop + 1
                    If ReportFilters.Item(6) = "Y" Then
                        If Not IsDBNull(rsRecordset.Fields("grp").Value) Then
                            Values(Kloop) = rsRecordset.Fields("grp").Value
                        End If
                        Kloop = Kloop + 1
                    End If
                    If ReportFilters.Item(5) = "Y" Then
                        If Not IsDBNull(rsRecordset.Fields("MCname").Value) Then
                            Values(Kloop) = rsRecordset.Fields("MCname").Value
                        End If

                        Kloop = Kloop + 1
                    End If
                    ' Raw codes of bcn and the parameters, kept for the row Tag. The shown cells
                    ' hold display names instead.
                    Dim Ubc_tmp1, Ubc_tmp2, Ubc_tmp3, Ubc_tmp4, Ubc_tmp5, Ubc_tmp6 As String
                    Ubc_tmp1 = ""
                    Ubc_tmp2 = ""
                    Ubc_tmp3 = ""
                    Ubc_tmp4 = ""
                    Ubc_tmp5 = ""
                    Ubc_tmp6 = ""

                    ' bcn is shown as it is stored, in the UBC column, with no name lookup.
                    If Not IsDBNull(rsRecordset.Fields("bcn").Value) Then
                        Values(Kloop) = rsRecordset.Fields("bcn").Value
                        Ubc_tmp6 = rsRecordset.Fields("bcn").Value
                    End If
                    Kloop = Kloop + 1

                    ' The parameter branches mirror the column setup: the cell gets the name from
                    ' MasterParameterCode2Name, and the raw code goes to the matching Ubc_tmp
                    ' variable.
                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para1").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Ubc_tmp1 = rsRecordset.Fields("para1").Value
                        End If
                        Kloop = Kloop + 1

                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para1").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Ubc_tmp1 = rsRecordset.Fields("para1").Value
                        End If
                        Kloop = Kloop + 1

                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para2").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Ubc_tmp2 = rsRecordset.Fields("para2").Value
                        End If
                        Kloop = Kloop + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para1").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Ubc_tmp1 = rsRecordset.Fields("para1").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para2").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Ubc_tmp2 = rsRecordset.Fields("para2").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para3").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para3").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para3").Value) Then
                            Ubc_tmp3 = rsRecordset.Fields("para3").Value
                        End If
                        Kloop = Kloop + 1

                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para1").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Ubc_tmp1 = rsRecordset.Fields("para1").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para2").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Ubc_tmp2 = rsRecordset.Fields("para2").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para3").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para3").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para3").Value) Then
                            Ubc_tmp3 = rsRecordset.Fields("para3").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para4").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para4").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para4").Value) Then
                            Ubc_tmp4 = rsRecordset.Fields("para4").Value
                        End If
                        Kloop = Kloop + 1
                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para1").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para1").Value) Then
                            Ubc_tmp1 = rsRecordset.Fields("para1").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para2").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para2").Value) Then
                            Ubc_tmp2 = rsRecordset.Fields("para2").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para3").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para3").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para3").Value) Then
                            Ubc_tmp3 = rsRecordset.Fields("para3").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para4").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para4").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para4").Value) Then
                            Ubc_tmp4 = rsRecordset.Fields("para4").Value
                        End If
                        Kloop = Kloop + 1
                        If Not IsDBNull(rsRecordset.Fields("para5").Value) Then
                            Values(Kloop) = mbuss.MasterParameterCode2Name(rsRecordset.Fields("para5").Value)
                        End If
                        If Not IsDBNull(rsRecordset.Fields("para5").Value) Then
                            Ubc_tmp5 = rsRecordset.Fields("para5").Value
                        End If
                        Kloop = Kloop + 1
                    End If


                    ' From here on each numeric cell is also added into Throw_Total_Footer at the
                    ' same index, giving per-column report totals.
                    Values(Kloop) = ERound(pMainQty, 2)
                    ' A blank total slot is set to 0 first, so adding the first row starts from
                    ' zero. The array keeps its values between calls unless the caller clears it.
                    If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                        Throw_Total_Footer(Kloop) = 0
                    End If
                    ' The cell is rounded to 2 places, while the running total is rounded to the
                    ' currency decimal setting.
                    Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + pMainQty, DefaultInfoSettings.CurrencyDecimalPlace)
                    Kloop = Kloop + 1

                    If Not IsDBNull(rsRecordset.Fields("MUnit").Value) Then
                        Values(Kloop) = rsRecordset.Fields("MUnit").Value
                    End If

                    Kloop = Kloop + 1

                    ' Each enabled unit writes book stock and then difference, in the same order
                    ' as the columns; disabled units use no index.
                    If Stock1 = True Then
                        Values(Kloop) = ERound(MStock, 2)

                        If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                            Throw_Total_Footer(Kloop) = 0
                        End If
                        Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + MStock, DefaultInfoSettings.CurrencyDecimalPlace)
                        Kloop = Kloop + 1
                        Values(Kloop) = ERound(DiffMStock, 2)

                        If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                            Throw_Total_Footer(Kloop) = 0
                        End If
                        Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + (DiffMStock), DefaultInfoSettings.CurrencyDecimalPlace)
                        Kloop = Kloop + 1
                    End If
                    If Stock2 = True Then
                        Values(Kloop) = ERound(AStock, 2)

                        If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                            Throw_Total_Footer(Kloop) = 0
                        End If
                        Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + AStock, DefaultInfoSettings.CurrencyDecimalPlace)
                        Kloop = Kloop + 1
                        Values(Kloop) = ERound(DiffAStock, 2)

                        If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                            Throw_Total_Footer(Kloop) = 0
                        End If
                        Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + DiffAStock, DefaultInfoSettings.CurrencyDecimalPlace)
                        Kloop = Kloop + 1
                    End If
                    If Stock3 = True Then
                        Values(Kloop) = ERound(SStock, 2)

                        If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                            Throw_Total_Footer(Kloop) = 0
                        End If
                        Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + SStock, DefaultInfoSettings.CurrencyDecimalPlace)
                        Kloop = Kloop + 1
                        Values(Kloop) = ERound(DiffSStock, 2)

                        If Len(Trim(Throw_Total_Footer(Kloop))) = 0 Then
                            Throw_Total_Footer(Kloop) = 0
                        End If
                        Throw_Total_Footer(Kloop) = ERound(Throw_Total_Footer(Kloop) + DiffSStock, DefaultInfoSettings.CurrencyDecimalPlace)
                        Kloop = Kloop + 1
                    End If

                    ' The ListViewItem is built from all 21 slots, and slots past the last column
                    ' are empty.
                    itmlist = New ListViewItem(Values)
                    ' Only rows with a nonzero main-unit difference get a full Tag. Rows shown
                    ' only because filter 7 is "Y" get ";".
                    If CDbl(ERound(DiffMStock, 2)) Then
                        Dim ItmCode As Double
                        Dim MGroup As Double
                        Dim MPrimary As Double
                        Dim Mstockqty As Double
                        Dim MUnit As Double
                        Dim AStockqty As Double
                        Dim AUnit As Double
                        Dim SStockqty As Double
                        Dim SUnit As Double

                        ' The item, group, location and unit codes are read without null checks
                        ' and converted to Double for the Tag.
                        ItmCode = rsRecordset.Fields("itemcode").Value
                        MGroup = rsRecordset.Fields("grpcode").Value
                        MPrimary = rsRecordset.Fields("mastercode1").Value
                        ' The quantities stored in the Tag are the rounded differences (PST minus
                        ' book), not book stock.
                        Mstockqty = ERound(DiffMStock, 2)
                        MUnit = rsRecordset.Fields("MUnitcode").Value
                        AStockqty = ERound(DiffAStock, 2)
                        AUnit = rsRecordset.Fields("Aunitcode").Value
                        SStockqty = ERound(DiffSStock, 2)
                        SUnit = rsRecordset.Fields("SUnitcode").Value

                        Dim MRP, SalesPrice1, SalesPrice2, SalesPrice3 As Double
                        MRP = 0
                        SalesPrice1 = 0
                        SalesPrice2 = 0
                        SalesPrice3 = 0
                        If Not IsDBNull(rsRecordset.Fields("Sp1").Value) Then
                            SalesPrice1 = rsRecordset.Fields("Sp1").Value
                        End If
                        If Not IsDBNull(rsRecordset.Fields("Sp2").Value) Then
                            SalesPrice2 = rsRecordset.Fields("Sp2").Value
                        End If
                        If Not IsDBNull(rsRecordset.Fields("Sp3").Value) Then
                            SalesPrice3 = rsRecordset.Fields("Sp3").Value
                        End If
                        If Not IsDBNull(rsRecordset.Fields("mrp").Value) Then
                            MRP = rsRecordset.Fields("mrp").Value
                        End If

                        ' Tag layout, split on ";": the marker "ParameterItemWise", item code,
                        ' group code, location code, then difference and unit code for main,
                        ' alternate and sub, then MRP and sale prices 1 to 3. Code reading the Tag
                        ' depends on this order.
                        itmlist.Tag = "ParameterItemWise" & ";" & ItmCode & ";" & MGroup & ";" & MPrimary & ";" & Mstockqty & ";" & MUnit & ";" & AStockqty & ";" & AUnit & ";" & SStockqty & ";" & SUnit & ";" & MRP & ";" & SalesPrice1 & ";" & SalesPrice2 & ";" & SalesPrice3 & ";"
                        ' It continues with bcn, the five raw parameter codes, an empty field,
                        ' Comp_BooksFrom twice and another empty field, and ends with a trailing
                        ' ";".
                        itmlist.Tag = itmlist.Tag & Ubc_tmp6 & ";" & Ubc_tmp1 & ";" & Ubc_tmp2 & ";" & Ubc_tmp3 & ";" & Ubc_tmp4 & ";" & Ubc_tmp5 & ";" & "" & ";" & AppGlobals.Comp_BooksFrom & ";" & AppGlobals.Comp_BooksFrom & ";" & "" & ";"
                    Else
                        ' A ";" Tag marks rows that have no difference data.
                        itmlist.Tag = ";"
                    End If
                    MastList.Items.Add(itmlist)

                End If

                ' Moves to the next record whether or not the current one was shown.
                rsRecordset.MoveNext()
            End While
            ' Closed only on this path; the Refresh branch opens no recordset.
            rsRecordset.Close()
        End If
        ' Both paths end here: the abort flag is left set and the progress bar is hidden. DoEvents
        ' lets the UI update before control returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
