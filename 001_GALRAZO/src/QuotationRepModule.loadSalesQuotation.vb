' Builds the sales quotation statement in a ListView from the voucher item reference table. Each
' quotation item line becomes one row with its ordered, cleared and pending quantities, an
' optional price and amount, and optional adjustment rows beneath it. loadSalesQuotation first
' guards against a repeated refresh and resets the labels. It then either hands the whole job to
' loadSalesQuotationpara when the parameter-wise filter is set, or lays out columns from the
' ReportFilters flags and the AltUnit, SubUnit and salesman settings, builds one grouped SQL query
' from the same flags, and walks its recordset writing cells into a reused string array and
' summing numeric cells into Throw_Total_Footer by column index. Because cells and totals are
' placed by one running column counter, columns must be added in the same order that each row
' writes its cells, and the shared reportAbort flag lets the loops stop early.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Data.SQLite
Partial Public Class QuotationRepModule


    ''' <summary>
    ''' ReportFilters is read by fixed index: 0 to 2 select accounts, 3 to 5 items, 6 to 8 MCs, 9 to
    ''' 11 bins, 12 the series, 13 and 14 the from and to dates, 16 the unit mode, 17 price and
    ''' amount columns, 18 adjustment rows, 19 pending-only, 20 parameter mode, 22 salesmen, 23 due
    ''' date and 24 unapproved vouchers. Throw_Total_Footer collects one running total per column
    ''' and is replaced in place at the end, and ReportReload records that a load has begun.
    ''' </summary>
    Public Sub loadSalesQuotation(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim RecordCount As Long
        Dim udtConfigParameter As ConfigurationInfo.udtInvParameterSetting

        ' When the refresh box is ticked and a load is already flagged, this call only raises
        ' reportAbort. Every recordset loop below checks that flag before each record, so a load
        ' in progress leaves at its next check. The progress bar is hidden and DoEvents lets the
        ' form process pending messages before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Setting the flag here is what sends the next call with the refresh box ticked through
        ' the early exit above.
        ReportReload = True
        LableHading.Text = "Sale Quotation Statements"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' clearlbl receives every header and footer label and the totals array before this run
        ' writes any header text or total.
        Call clearlbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Call clearlbl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' TempBranchFilter stays empty unless multi-branch mode is on and a single branch or a
        ' branch group is chosen. It then limits vchcode to vouchers whose series is among the
        ' codes from BranchSeriesCodes, passing False for one branch and True for a group. It
        ' begins with " and ", so it is only appended after another condition, both in the main
        ' query and in the adjustment query.
        Dim TempBranchFilter As String = ""
        If EnableMultiBranch = True Then
            If ReportBranchName <> "ALL" Then
                If ReportBranchGroup = "ONE" Then
                    TempBranchFilter = " and vchcode in (select vchcode from tran1 where seriescode in (" & BranchSeriesCodes(ReportBranchName, False) & " )) "
                ElseIf ReportBranchGroup = "GROUP" Then
                    TempBranchFilter = " and vchcode in (select vchcode from tran1 where seriescode in (" & BranchSeriesCodes(ReportBranchName, True) & " )) "
                End If
            End If
        End If

        ' With the parameter-wise flag at "Y" the whole table is built by loadSalesQuotationpara.
        ' Control then still falls through to the footer-total and view settings at the end of
        ' this method.
        If ReportFilters.Item(20) = "Y" Then
            Call loadSalesQuotationpara(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        Else


            Dim mRate As Double = -1
            Dim mFinalAmt As Double = -1
            Dim umasterItemGrp As MasterConfig.udtMasterItemGrp
            ' mItemGrp picks the group whose configuration parameters are loaded. For a single
            ' account it is the parent group of the code that MasterName2Code gives with type 6.
            ' For an account group it is the code of the group name with type 5. It falls back to
            ' -1 when that group's ParameterConfigType is 0 or when the scope is ALL, SELECTED or
            ' CATEGORY, and that value is what LoadConfigParameter receives.
            Dim mItemGrp As Long = -1
            If ReportFilters.Item(0) = "ONE" Then
                mItemGrp = MasterCode2ParGrpCode(MasterName2Code(ReportFilters.Item(2), 6))
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                mItemGrp = MasterName2Code(ReportFilters.Item(1), 5)
            End If
            umasterItemGrp = LoadItemGrpMaster(mItemGrp)
            If umasterItemGrp.ParameterConfigType = 0 Then mItemGrp = -1
            If ReportFilters.Item(0) = "ALL" Or ReportFilters.Item(0) = "SELECTED" Or ReportFilters.Item(0) = "CATEGORY" Then mItemGrp = -1
            udtConfigParameter = LoadConfigParameter(mItemGrp)
            Dim ColCount As Integer

            ' Columns are added in exactly the order each row writes its cells below. With the
            ' unapproved option on, a narrow first column holds the "*" marker, which shifts every
            ' later cell and total index by one.
            If ReportFilters.Item(24) = "Y" Then
                MastList.Columns.Add("", 15, HorizontalAlignment.Center)
            End If
            MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
            ' One to three salesman columns follow the configured NumberOfSaleman, and any other
            ' count adds none. The row code below applies the same test, so its cells stay aligned
            ' with these headers.
            If ReportFilters.Item(22) = "Y" Then
                If udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                If udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left) : MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                If udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left) : MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left) : MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
            End If
            ' In "All" unit mode each enabled unit gets its own unit, quantity, cleared, pending
            ' and optional price columns, with one Amount column after all of them. Example: with
            ' no marker, no salesmen, price on and AltUnit and SubUnit off, the columns are Date,
            ' Vch. No., Party, Item, Main Unit, Qty., Cleared Qty, Pending Qty, Main Price and
            ' Amount, at indices 0 to 9.
            If ReportFilters.Item(16) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(17) = "Y" Then
                    MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
                End If

                If AltUnit = True Then
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(17) = "Y" Then
                        MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                    End If
                End If
                If SubUnit = True Then
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(17) = "Y" Then
                        MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
                    End If
                End If
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            Else
                ' Outside "All" mode a single unit block is shown. Price and Amount are added
                ' together only under the price option, so without it the table has no amount
                ' column at all.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add(" Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(17) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The due date column sits after the quantity and amount columns, which matches where
            ' rows write it after their unit blocks.
            If ReportFilters.Item(23) = "Y" Then
                MastList.Columns.Add("Due Dated", 100, HorizontalAlignment.Left)
            End If

            ' Adjustment columns go at the far right. Main rows leave them empty, and the
            ' adjustment rows added under each quotation line fill only these after padding every
            ' column to their left with blanks.
            If ReportFilters.Item(18) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)

                If ReportFilters.Item(16) = "All" Then
                    ' In "All" mode there is one adjusted-quantity column per enabled unit;
                    ' otherwise a single column holds the main-unit movement.
                    MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                    If AltUnit = True Then MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                    If SubUnit = True Then MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(17) = "Y" Then
                    MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                End If
            End If


            ' The header labels restate the unit mode and the account, MC and bin selections
            ' chosen in ReportFilters.
            Lbl_Header2.Text = ("Unit : " & ReportFilters.Item(16) & "")

            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "All Accounts"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = ("Group Name : " & ReportFilters.Item(1))
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = ("Account Name : " & ReportFilters.Item(2))
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header4.Text = ("Category Name : " & ReportFilters.Item(2))
            End If

            ' Any MC scope other than ALL or GROUP is labelled with the single MC name from index
            ' 8, and any bin scope other than ALL or "Under MC" with the bin name from index 11.
            If ReportFilters.Item(6) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters.Item(6) = "GROUP" Then
                Lbl_Header5.Text = ("MC Group Name : " & ReportFilters.Item(7))
            Else
                Lbl_Header5.Text = ("MC Name : " & ReportFilters.Item(8))
            End If

            If ReportFilters.Item(9) = "ALL" Then
                Lbl_Header3.Text = "All Bin"
            ElseIf ReportFilters.Item(9) = "Under MC" Then
                Lbl_Header3.Text = ("Under MC Name : " & ReportFilters.Item(10))
            Else
                Lbl_Header3.Text = ("Bin Name : " & ReportFilters.Item(11))
            End If

            ' The maroon footer explains the "*" cells and maroon rows that mark vouchers whose
            ' PostApprovalStatus is 0.
            If ReportFilters.Item(24) = "Y" Then
                Lbl_Footer3.Text = " * Unapproved Vouchers"
                Lbl_Footer3.ForeColor = Color.Maroon
            End If


            ' FixColumnWidth runs once all columns exist and before any row is added.
            Call FixColumnWidth(MastList)

            ' ItemLists is one 51-slot buffer reused for every row. Indices 0 to 31 are blanked
            ' before each main row, because a cell skipped on a null value must not show text left
            ' over from the previous row.
            Dim ItemLists(50) As String
            ' BeginUpdate suspends redrawing while rows are added. Each abort exit inside the
            ' loops calls EndUpdate before leaving.
            MastList.BeginUpdate()
            Dim myItems As ListViewItem
            Dim Qry As String
            Dim ColorItem As Integer
            ' LastCode starts at -99999999, so the first row's vchcode differs from it and that
            ' row shows its date, voucher number and party. Later rows of the same voucher leave
            ' those three cells blank.
            Dim LastCode As Long = -99999999
            Dim LastBillCode As String = ""
            ' LastVchNo does the same job for the due date, but it compares voucher number text
            ' rather than the voucher code.
            Dim LastVchNo As String = ""
            ' mainPend and mainAdj hold the current row's main-unit pending and cleared sums, with
            ' null read as 0. mainPend drives the pending-only filter, and mainAdj chooses the Tag
            ' format.
            Dim mainPend As Double = 0
            Dim mainAdj As Double = 0
            Dim ShowItem As Boolean = False
            Dim RSet As ADODB.Recordset
            ' The outer select sums quantities and amounts over the inner rows that share the
            ' grouping keys. Each resulting recordset row carries names, unit names, salesmen,
            ' codes and the approval status for one quotation line.
            Qry = "   Select  dated,duedate,vchno,partyName,itemName,itemcode,saleman1, saleman2, saleman3,sum(mainqty) as mainqty1,partycode,sum(mainAdj) as mainAdj1,sum(mainPend) as mainPend1,mUnit ,"
            Qry = Qry & " sum(altqty) as altqty1,sum(altAdj) as altAdj1,sum(altPend) as altPend1,aUnit,sum(subqty) as subqty1,sum(subAdj) as subAdj1,sum(subPend) as subPend1,sUnit,sum(amount) as amount1,vchcode,vchtype,series,bincode,mccode,rectype,PostApprovalStatus   from ("
            ' The inner query reads every VchItemRef row and attaches the party and item names
            ' from master1 and the voucher's series from tran1.
            Qry = Qry & " select dated,duedate,vchcode,vchtype,vchno,refcode,refno,amount,rectype,bincode,mccode,itemsrno, itemcode,method,partycode,PostApprovalStatus,"
            Qry = Qry & " (select  Name  from master1 as m where m.code=VchItemRef.partycode) as partyName,"
            Qry = Qry & " (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,  "
            Qry = Qry & " (select name from master1 as m where m.code=VchItemRef.itemcode) as itemName,"
            ' Salesman names come from tran2 columns v84, v85 and v86 on the row with the same
            ' voucher, item code and serial number, each resolved to a name in master1.
            Qry = Qry & "  (select name from master1 where code in  (select v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman1,"
            Qry = Qry & " (select name from master1 where code in  (select v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman2,"
            Qry = Qry & " (select name from master1 where code in  (select v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman3,"


            ' For each unit, the Adj sum adds the quantities of method 2 rows that share the
            ' line's RefCode. The Pend sum adds all rows sharing that RefCode, and both are
            ' limited to the report dates. Example: a line of 10 whose method 2 rows sum to -4
            ' gives mainAdj -4, shown as cleared 4, and mainPend 10 + (-4) = 6.
            Qry = Qry & " mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2  and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & " ) as mainAdj, "
            Qry = Qry & " (select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & " ) as mainPend,  "
            ' Unit names come from the item's own master record: v1 for the main unit, v4 for the
            ' alt unit and v8 for the sub unit, each resolved to a name in master1.
            Qry = Qry & " (select name from master1 where code in(select v1 from master1 as m where m.Code=vchitemref.itemcode)) as mUnit,  "

            Qry = Qry & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2  and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & " ) as altAdj,   "
            Qry = Qry & " (select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & " ) as altPend,  "
            Qry = Qry & " (select name from master1 where code in(select v4 from master1 as m where m.Code=vchitemref.itemcode)) as aUnit,  "

            Qry = Qry & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & " ) as subAdj,  "
            Qry = Qry & " (select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode  and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & " ) as subPend, "
            Qry = Qry & " (select name from master1 where code in(select v8 from master1 as m where m.Code=vchitemref.itemcode)) as sUnit  "

            ' Every optional filter below appends a condition that ends in " and ". The fixed
            ' vchtype and method test closes the chain, so the WHERE clause stays valid even when
            ' every scope is ALL.
            Qry = Qry & "  from VchItemRef) as v where"

            ' "--All Series--" adds nothing. Any other series name is turned into a code through
            ' MasterSeriesName2Code with 26, which limits vouchers to that series.
            If ReportFilters.Item(12) = "--All Series--" Then
                Qry = Qry & ""
            Else
                Qry = Qry & " vchcode in (select vchcode from tran1 where seriescode = " & MasterSeriesName2Code(ReportFilters.Item(12), 26) & ") and "
            End If


            If ReportFilters.Item(3) = "ALL" Then
                Qry = Qry & ""
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                ' The group list from the reading helper is followed by "-1" inside IN. The
                ' helper's list therefore has to end with a comma, and an empty list still gives
                ' the valid IN (-1). The party and MC group filters below work the same way.
                Qry = Qry & " itemcode in (select code from master1 where parentgrp in (" & mReportDataReading(ReportFilters.Item(4)) & "-1)) and  "
            ElseIf ReportFilters.Item(3) = "ONE" Then
                Qry = Qry & " itemcode = " & MasterName2Code(ReportFilters.Item(5), 6) & " and "
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                ' SELECTED uses the code list already held in TempSelectedItem. CATEGORY matches
                ' items through mastercategory, using the category code from MasterName2Code with
                ' type 121.
                Qry = Qry & " itemcode in ( " & TempSelectedItem & ") and  "
            ElseIf ReportFilters.Item(3) = "CATEGORY" Then
                Qry = Qry & " itemcode in(select mastercode from mastercategory where catecode in (" & MasterName2Code(ReportFilters.Item(5), 121) & ")) and "
            End If


            If ReportFilters.Item(0) = "ALL" Then
                Qry = Qry & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' Party scopes mirror the item scopes but restrict matches to mastertype 2. A
                ' single account matches on name or alias, with quotes doubled so names that
                ' contain an apostrophe stay inside the SQL literal.
                Qry = Qry & " partycode in (select code from master1 where mastertype=2 and parentgrp in (" & mReportAccountGroupReading(ReportFilters.Item(1), False) & "-1)) and "
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Qry = Qry & " partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "') ) and "
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Qry = Qry & " partycode in (" & TempSelectedAccount & ") and "
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Qry = Qry & " partycode in(select mastercode from mastercategory where catecode in (" & MasterName2Code(ReportFilters.Item(2), 101) & ")) and "
            End If

            ' Bin conditions apply only when EnableBin is on. "Under MC" filters by the MC code
            ' and "ONE" by the bin code.
            If EnableBin = True Then
                If ReportFilters.Item(9) = "ALL" Then
                    Qry = Qry & ""
                ElseIf ReportFilters.Item(9) = "Under MC" Then
                    Qry = Qry & " mccode = " & MasterName2Code(ReportFilters.Item(10), 11) & " and  "
                ElseIf ReportFilters.Item(9) = "ONE" Then
                    Qry = Qry & " Bincode = " & MasterName2Code(ReportFilters.Item(11), 130) & " and  "
                End If
            End If


            If ReportFilters.Item(6) = "ALL" Then
                Qry = Qry & ""
            ElseIf ReportFilters.Item(6) = "GROUP" Then
                ' MC scopes work like the party scopes, restricted to mastertype 11. SELECTED uses
                ' the list in TempSelectedMC.
                Qry = Qry & " mccode in (select code from master1 where mastertype=11 and parentgrp in (" & mReportMCGroupReading(ReportFilters.Item(7)) & "-1)) and "
            ElseIf ReportFilters.Item(6) = "ONE" Then
                Qry = Qry & " mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(8), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(8), "'", "''") & "') ) and "
            ElseIf ReportFilters.Item(6) = "SELECTED" Then
                Qry = Qry & " mccode in (" & TempSelectedMC & ") and "
            End If

            ' Only rows with vchtype 26 and method 1 become main rows. Rows of other methods with
            ' the same RefCode reach the report only through the Adj and Pend sums and, when
            ' enabled, as adjustment rows.
            Qry = Qry & " vchtype=26 and method =1"
            ' With unapproved vouchers off, rows with PostApprovalStatus 0 are dropped. With the
            ' option on they stay and are marked later.
            If ReportFilters.Item(24) = "N" Then
                Qry = Qry & " and PostApprovalStatus <> 0 "
            End If

            ' The date bounds are the same as those in the sum subqueries, so the main rows and
            ' their cleared and pending sums cover only the report period.
            Qry = Qry & " and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & "   " & TempBranchFilter

            ' Grouping includes ItemSrNo, so two lines of one item on one voucher stay separate.
            ' Ordering by date, voucher number, vchcode and ItemSrNo keeps each voucher's lines
            ' next to each other, which the LastCode and LastVchNo blanking depends on.
            Qry = Qry & "  group by dated,duedate,vchno,partyName,itemName,itemcode,saleman1, saleman2, saleman3,mUnit,aUnit,sUnit,vchcode,vchtype,series,bincode,mccode,rectype,partycode,ItemSrNo,PostApprovalStatus  order by dated,vchno,vchcode,ItemSrNo,itemcode"
            RSet = New ADODB.Recordset
            RSet = RunSqlQueryReturn(Qry, 1)

            ' Progress is the row's position over RSet.RecordCount, taken before the counter moves
            ' on. Example: with 50 records, the first row sets 2, the third sets 6 and the last
            ' sets 100.
            RecordCount = 1
            While (RSet.EOF = False)
                ' This check runs before each record. The exit leaves the rows already added in
                ' the list and skips the footer totals and view setup at the end.
                If reportAbort = True Then MastList.EndUpdate() : Exit Sub
                PrgressBar.Value = (RecordCount / RSet.RecordCount) * 100
                RecordCount = RecordCount + 1
                ItemLists(0) = ""
                ItemLists(1) = ""
                ItemLists(2) = ""
                ItemLists(3) = ""
                ItemLists(4) = ""
                ItemLists(5) = ""
                ItemLists(6) = ""
                ItemLists(7) = ""
                ItemLists(8) = ""
                ItemLists(9) = ""
                ItemLists(10) = ""
                ItemLists(11) = ""
                ItemLists(12) = ""
                ItemLists(13) = ""
                ItemLists(14) = ""
                ItemLists(15) = ""
                ItemLists(16) = ""
                ItemLists(17) = ""
                ItemLists(18) = ""
                ItemLists(19) = ""
                ItemLists(20) = ""
                ItemLists(21) = ""
                ItemLists(22) = ""
                ItemLists(23) = ""
                ItemLists(24) = ""
                ItemLists(25) = ""
                ItemLists(26) = ""
                ItemLists(27) = ""
                ItemLists(28) = ""
                ItemLists(29) = ""
                ItemLists(30) = ""
                ItemLists(31) = ""


                ' ColCount is both the cell index in ItemLists and the slot in Throw_Total_Footer.
                ' Totals stay under the right column only while every branch advances it exactly
                ' as the headers were added.
                ColCount = 0
                mainPend = 0
                mainAdj = 0


                ' Null sums, which occur when no rows fall in the date range, are left at the 0
                ' set just above.
                If IsDBNull(RSet("mainAdj1").Value) = False Then
                    mainAdj = RSet("mainAdj1").Value
                End If
                If IsDBNull(RSet("mainPend1").Value) = False Then
                    mainPend = RSet("mainPend1").Value
                End If

                ' Pending-only mode hides a line once its pending main quantity is 0 or less,
                ' which includes a null pending sum read as 0. Otherwise every line is shown.
                ' Hidden lines add nothing to the totals and get no adjustment rows.
                ShowItem = False
                If ReportFilters.Item(19) = "N" Then
                    ShowItem = True
                Else
                    If mainPend > 0 Then
                        ShowItem = True
                    End If
                End If

                If ShowItem Then


                    ' The marker cell is always used when the option is on, but it holds "*" only
                    ' for PostApprovalStatus 0.
                    If ReportFilters.Item(24) = "Y" Then
                        If RSet("PostApprovalStatus").Value = 0 Then
                            ItemLists(ColCount) = "*"
                        End If
                        ColCount = ColCount + 1
                    End If


                    ' Date, voucher number and party are written only when vchcode changes. The
                    ' date uses Date2Str for the DMY company format and "dd-MM-yyyy" otherwise.
                    If LastCode <> RSet("vchcode").Value Then

                        If Comp_CompanyDateType = DMY Then
                            ItemLists(ColCount) = Date2Str(RSet("dated").Value)
                        Else
                            ItemLists(ColCount) = Format(RSet("dated").Value, "dd-MM-yyyy")
                        End If
                        ColCount = ColCount + 1


                        ItemLists(ColCount) = Trim(RSet("vchno").Value)
                        ColCount = ColCount + 1

                        ItemLists(ColCount) = RSet("partyName").Value
                        ColCount = ColCount + 1
                    Else
                        ItemLists(ColCount) = ""
                        ColCount = ColCount + 1

                        ItemLists(ColCount) = ""
                        ColCount = ColCount + 1

                        ItemLists(ColCount) = ""
                        ColCount = ColCount + 1
                    End If

                    ' LastCode is updated only for rows that pass the filter. If a voucher's first
                    ' line is hidden, its next shown line still gets the date, number and party.
                    LastCode = RSet("vchcode").Value

                    ItemLists(ColCount) = RSet("itemName").Value
                    ColCount = ColCount + 1

                    ' A null salesman name leaves its cell blank, but the index still advances so
                    ' later cells keep their columns.
                    If ReportFilters.Item(22) = "Y" Then


                        If udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                            If Not IsDBNull(RSet("saleman1").Value) Then
                                ItemLists(ColCount) = RSet("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                        End If

                        If udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                            If Not IsDBNull(RSet("saleman1").Value) Then
                                ItemLists(ColCount) = RSet("saleman1").Value
                            End If
                            ColCount = ColCount + 1

                            If Not IsDBNull(RSet("saleman2").Value) Then
                                ItemLists(ColCount) = RSet("saleman2").Value
                            End If
                            ColCount = ColCount + 1
                        End If

                        If udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                            If Not IsDBNull(RSet("saleman1").Value) Then
                                ItemLists(ColCount) = RSet("saleman1").Value
                            End If
                            ColCount = ColCount + 1

                            If Not IsDBNull(RSet("saleman2").Value) Then
                                ItemLists(ColCount) = RSet("saleman2").Value
                            End If
                            ColCount = ColCount + 1

                            If Not IsDBNull(RSet("saleman3").Value) Then
                                ItemLists(ColCount) = RSet("saleman3").Value
                            End If
                            ColCount = ColCount + 1
                        End If

                    End If


                    If ReportFilters.Item(16) = "All" Then


                        ' Every total follows one pattern: an empty footer slot is seeded with 0,
                        ' then the value is added and the sum rounded to CurrencyDecimalPlace.
                        ' Example: an empty slot receiving 12.5 and then 7.5 holds 20 after the
                        ' second row.
                        ItemLists(ColCount) = RSet("mUnit").Value
                        ColCount = ColCount + 1

                        ItemLists(ColCount) = MyRound(RSet("mainqty1").Value, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("mainqty1").Value), CurrencyDecimalPlace)
                        ColCount = ColCount + 1

                        ' Cleared shows the negated adjustment sum. A null sum leaves the cell
                        ' blank and the total untouched, yet the index still moves on.
                        If IsDBNull(RSet("mainAdj1").Value) = False Then
                            ItemLists(ColCount) = MyRound((RSet("mainAdj1").Value * -1), CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("mainAdj1").Value * -1), CurrencyDecimalPlace)
                        End If
                        ColCount = ColCount + 1

                        If IsDBNull(RSet("mainPend1").Value) = False Then
                            ItemLists(ColCount) = MyRound(RSet("mainPend1").Value, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("mainPend1").Value), CurrencyDecimalPlace)
                        End If
                        ColCount = ColCount + 1

                        ' The price is amount1 divided by the unit's own quantity, so each unit
                        ' block shows its own rate. Example: an amount of 1000 over mainqty 40
                        ' gives a main price of 25.
                        If ReportFilters.Item(17) = "Y" Then
                            ItemLists(ColCount) = MyRound((RSet("amount1").Value / RSet("mainqty1").Value), CurrencyDecimalPlace)
                            ColCount = ColCount + 1
                        End If


                        ' The alt and sub blocks repeat the main block with their own unit name,
                        ' quantities and price. They are written only when AltUnit or SubUnit is
                        ' on, matching the header blocks.
                        If AltUnit = True Then

                            ItemLists(ColCount) = RSet("aUnit").Value
                            ColCount = ColCount + 1

                            ItemLists(ColCount) = MyRound(RSet("altqty1").Value, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("altqty1").Value), CurrencyDecimalPlace)
                            ColCount = ColCount + 1

                            If IsDBNull(RSet("altAdj1").Value) = False Then
                                ItemLists(ColCount) = MyRound((RSet("altAdj1").Value * -1), CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("altAdj1").Value * -1), CurrencyDecimalPlace)
                            End If
                            ColCount = ColCount + 1

                            If IsDBNull(RSet("altPend1").Value) = False Then
                                ItemLists(ColCount) = MyRound(RSet("altPend1").Value, CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("altPend1").Value), CurrencyDecimalPlace)
                            End If
                            ColCount = ColCount + 1

                            If ReportFilters.Item(17) = "Y" Then
                                ItemLists(ColCount) = MyRound((RSet("amount1").Value / RSet("altqty1").Value), CurrencyDecimalPlace)
                                ColCount = ColCount + 1
                            End If

                        End If


                        If SubUnit = True Then

                            ItemLists(ColCount) = RSet("sUnit").Value
                            ColCount = ColCount + 1

                            ItemLists(ColCount) = MyRound(RSet("subqty1").Value, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("subqty1").Value), CurrencyDecimalPlace)
                            ColCount = ColCount + 1

                            If IsDBNull(RSet("subAdj1").Value) = False Then
                                ItemLists(ColCount) = MyRound((RSet("subAdj1").Value * -1), CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("subAdj1").Value * -1), CurrencyDecimalPlace)
                            End If
                            ColCount = ColCount + 1

                            If IsDBNull(RSet("subPend1").Value) = False Then
                                ItemLists(ColCount) = MyRound(RSet("subPend1").Value, CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("subPend1").Value), CurrencyDecimalPlace)
                            End If
                            ColCount = ColCount + 1

                            If ReportFilters.Item(17) = "Y" Then
                                ItemLists(ColCount) = MyRound((RSet("amount1").Value / RSet("subqty1").Value), CurrencyDecimalPlace)
                                ColCount = ColCount + 1
                            End If
                        End If


                        ' The amount cell takes amount1 as returned, while its total is rounded.
                        ' In this mode it is written even with the price option off, because the
                        ' header always adds Amount here.
                        ItemLists(ColCount) = RSet("amount1").Value
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("amount1").Value), CurrencyDecimalPlace)
                        ColCount = ColCount + 1

                    Else

                        ' Outside "All" mode the single block always shows the main unit name and
                        ' main quantities under the generic Unit heading.
                        ItemLists(ColCount) = RSet("mUnit").Value
                        ColCount = ColCount + 1

                        ItemLists(ColCount) = MyRound(RSet("mainqty1").Value, CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("mainqty1").Value), CurrencyDecimalPlace)
                        ColCount = ColCount + 1

                        If IsDBNull(RSet("mainAdj1").Value) = False Then
                            ItemLists(ColCount) = MyRound((RSet("mainAdj1").Value * -1), CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("mainAdj1").Value * -1), CurrencyDecimalPlace)
                        End If
                        ColCount = ColCount + 1


                        If IsDBNull(RSet("mainPend1").Value) = False Then
                            ItemLists(ColCount) = MyRound(RSet("mainPend1").Value, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("mainPend1").Value), CurrencyDecimalPlace)
                        End If
                        ColCount = ColCount + 1

                        ' Price and amount are written as a pair under the price option, matching
                        ' the two columns the header adds together.
                        If ReportFilters.Item(17) = "Y" Then
                            ItemLists(ColCount) = MyRound((RSet("amount1").Value / RSet("mainqty1").Value), CurrencyDecimalPlace)
                            ColCount = ColCount + 1

                            ItemLists(ColCount) = MyRound(RSet("amount1").Value, CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(RSet("amount1").Value), CurrencyDecimalPlace)
                            ColCount = ColCount + 1
                        End If

                    End If
                    ''------------DATE GROUPING//
                    If LastVchNo <> RSet("vchno").Value Then
                        ' The due date appears only on the first row of each voucher number, in
                        ' the same format as the row date. Later rows with the same number still
                        ' use the column, with an empty cell.
                        If ReportFilters.Item(23) = "Y" Then
                            If Comp_CompanyDateType = DMY Then
                                ItemLists(ColCount) = Date2Str(RSet("duedate").Value)
                            Else
                                ItemLists(ColCount) = Format(RSet("duedate").Value, "dd-MM-yyyy")
                            End If
                            ColCount = ColCount + 1
                        End If
                    Else
                        If ReportFilters.Item(23) = "Y" Then
                            ItemLists(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                    End If


                    ' Like LastCode, this is updated only for rows that are shown.
                    LastVchNo = RSet("vchno").Value
                    ''------------DATE GROUPING//
                    Call AddLVItemTellerel(MastList, ItemLists, RSet("Vchcode").Value, 1, 1, 1, 0)
                    ' The ListViewItem takes the whole 51-slot buffer, so slots beyond the last
                    ' column become subitems that the details view does not display.
                    myItems = New ListViewItem(ItemLists)


                    ' The Tag takes one of two forms. For a line with any cleared quantity it
                    ' starts with "SalesQuotationdet", followed by the party, item, MC and bin
                    ' names, vchcode, report dates and options, rectype and the parameter flag.
                    ' Otherwise it holds vchcode, series and vchtype. Anything reading the Tag has
                    ' to split on ";" and tell the two forms apart by the first field.
                    If mainAdj <> 0 Then
                        myItems.Tag = "SalesQuotationdet;" & RSet("partyName").Value & ";" & RSet("itemName").Value & ";" & MasterCode2Name(RSet("mccode").Value) & ";" & MasterCode2Name(RSet("bincode").Value) & ";" & RSet("vchcode").Value & ";" & ReportFilters.Item(13) & ";" & ReportFilters.Item(14) & ";" & ReportFilters.Item(15) & ";" & ReportFilters.Item(16) & ";" & ReportFilters.Item(17) & ";" & RSet("rectype").Value & ";" & ReportFilters.Item(20) & ";"
                    Else
                        myItems.Tag = RSet("vchcode").Value & ";" & RSet("series").Value & ";" & RSet("vchtype").Value & ";"
                    End If

                    ' Unapproved rows are coloured maroon only when the option is on; with it off
                    ' the query has already excluded them.
                    If ReportFilters.Item(24) = "Y" And RSet("PostApprovalStatus").Value = 0 Then
                        myItems.ForeColor = Color.Maroon
                    End If
                    MastList.Items.Add(myItems)


                    ' Adjustment mode looks up the method 1 reference rows of this voucher and
                    ' item. For each RefCode it fetches the rows of other methods in the report
                    ' period and branch, and adds one row per movement below the quotation line.
                    If ReportFilters.Item(18) = "Y" Then
                        Qry = "    Select RefCode,vchcode,itemcode from VchItemRef where vchcode=" & RSet("vchcode").Value & " and itemcode =" & RSet("itemcode").Value & " and method=1"
                        Dim tRSet As New ADODB.Recordset
                        tRSet = RunSqlQueryReturn(Qry, 1)
                        While tRSet.EOF = False
                            If reportAbort = True Then MastList.EndUpdate() : Exit Sub
                            ' Of this query's columns, only dated, vchtype, mainqty, altqty,
                            ' subqty and amount are read below.
                            Qry = "   select dated,vchtype,vchcode, mainqty,itemcode,"
                            Qry = Qry & " (select sum(mainqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as mainAdj,  altqty,"
                            Qry = Qry & " (select sum(altqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as altAdj, subqty,"
                            Qry = Qry & " (select sum(subqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as subAdj, amount,narration "
                            Qry = Qry & " from VchItemRef where   method <>1 and refcode=" & tRSet("refcode").Value & " " & "  and dated>=" & QueryDateAdd(CDate(ReportFilters.Item(13)), 0, False) & "  and dated<=" & QueryDateAdd(CDate(ReportFilters.Item(14)), 0, False) & TempBranchFilter
                            Dim tRSet2 As New ADODB.Recordset
                            tRSet2 = RunSqlQueryReturn(Qry, 1)
                            While tRSet2.EOF = False
                                If reportAbort = True Then MastList.EndUpdate() : Exit Sub
                                ' The buffer is blanked again for each adjustment row, so values
                                ' from the quotation line above do not show in it.
                                ItemLists(0) = ""
                                ItemLists(1) = ""
                                ItemLists(2) = ""
                                ItemLists(3) = ""
                                ItemLists(4) = ""
                                ItemLists(5) = ""
                                ItemLists(6) = ""
                                ItemLists(7) = ""
                                ItemLists(8) = ""
                                ItemLists(9) = ""
                                ItemLists(10) = ""
                                ItemLists(11) = ""
                                ItemLists(12) = ""
                                ItemLists(13) = ""
                                ItemLists(14) = ""
                                ItemLists(15) = ""
                                ItemLists(16) = ""
                                ItemLists(17) = ""
                                ItemLists(18) = ""
                                ItemLists(19) = ""
                                ItemLists(20) = ""
                                ItemLists(21) = ""
                                ItemLists(22) = ""
                                ItemLists(23) = ""
                                ItemLists(24) = ""
                                ItemLists(25) = ""
                                ItemLists(26) = ""
                                ItemLists(27) = ""
                                ItemLists(28) = ""
                                ItemLists(29) = ""
                                ItemLists(30) = ""
                                ColCount = 0


                                ' Blank cells stand in for the marker, Date, Vch. No., Party and
                                ' Item columns before the padding for the quantity blocks.
                                If ReportFilters.Item(24) = "Y" Then
                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1
                                End If

                                ItemLists(ColCount) = ""
                                ColCount = ColCount + 1

                                ItemLists(ColCount) = ""
                                ColCount = ColCount + 1

                                ItemLists(ColCount) = ""
                                ColCount = ColCount + 1

                                ItemLists(ColCount) = ""
                                ColCount = ColCount + 1


                                If ReportFilters.Item(20) = "Y" Then

                                    If udtConfigParameter.SrNo = 1 Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    ElseIf udtConfigParameter.SrNo = 2 Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    ElseIf udtConfigParameter.SrNo = 3 Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    ElseIf udtConfigParameter.SrNo = 4 Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    ElseIf udtConfigParameter.SrNo = 5 Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                End If


                                ' The blank unit blocks mirror the header. In "All" mode each
                                ' enabled unit gets four cells plus a price cell under the price
                                ' option, followed by one Amount cell. Outside "All" mode there
                                ' are four cells, plus price and amount under the price option.
                                If ReportFilters.Item(16) = "All" Then


                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    If ReportFilters.Item(17) = "Y" Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If

                                    If AltUnit = True Then
                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    If ReportFilters.Item(17) = "Y" Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                    End If

                                    If SubUnit = True Then
                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    If ReportFilters.Item(17) = "Y" Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                    End If

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                Else

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1

                                    If ReportFilters.Item(17) = "Y" Then
                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1

                                        ItemLists(ColCount) = ""
                                        ColCount = ColCount + 1
                                    End If
                                End If
                                ' A blank due date cell keeps the movement's date under the
                                ' adjustment Date column.
                                If ReportFilters.Item(23) = "Y" Then
                                    ItemLists(ColCount) = ""
                                    ColCount = ColCount + 1
                                End If

                                ' The movement's own date is formatted the same way as the dates
                                ' in the main rows.
                                If Comp_CompanyDateType = DMY Then
                                    ItemLists(ColCount) = Date2Str(tRSet2("dated").Value)
                                Else
                                    ItemLists(ColCount) = Format(tRSet2("dated").Value, "dd-MM-yyyy")
                                End If

                                ColCount = ColCount + 1

                                ' Adj. By shows the short name of the movement's voucher type, as
                                ' given by Vchtype2ShortName.
                                ItemLists(ColCount) = Vchtype2ShortName(tRSet2("vchtype").Value)
                                ColCount = ColCount + 1

                                ' Adjusted quantities are negated for display, like the cleared
                                ' column. They are added to the totals of the adjustment columns,
                                ' which are separate slots from the Cleared column totals.
                                If ReportFilters.Item(16) = "All" Then
                                    If IsDBNull(tRSet2("mainqty").Value) = False Then
                                        ItemLists(ColCount) = MyRound(tRSet2("mainqty").Value * -1, CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                        Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(tRSet2("mainqty").Value * -1), CurrencyDecimalPlace)
                                    End If
                                    ColCount = ColCount + 1


                                    If AltUnit = True Then
                                        If IsDBNull(tRSet2("altqty").Value) = False Then
                                            ItemLists(ColCount) = MyRound(tRSet2("altqty").Value * -1, CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(tRSet2("altqty").Value * -1), CurrencyDecimalPlace)
                                        End If
                                        ColCount = ColCount + 1
                                    End If


                                    ' The sub-unit movement follows the alt one only when SubUnit
                                    ' is on, matching the adjustment header order.
                                    If SubUnit = True Then
                                        If IsDBNull(tRSet2("subqty").Value) = False Then
                                            ItemLists(ColCount) = MyRound(tRSet2("subqty").Value * -1, CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                            Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(tRSet2("subqty").Value * -1), CurrencyDecimalPlace)
                                        End If
                                        ColCount = ColCount + 1
                                    End If

                                Else

                                    If IsDBNull(tRSet2("mainqty").Value) = False Then
                                        ItemLists(ColCount) = MyRound(tRSet2("mainqty").Value * -1, CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                        Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(tRSet2("mainqty").Value * -1), CurrencyDecimalPlace)
                                    End If
                                    ColCount = ColCount + 1
                                End If

                                ' The movement amount is negated as well and totalled in the Adj.
                                ' Amt. slot.
                                If ReportFilters.Item(17) = "Y" Then
                                    ItemLists(ColCount) = MyRound(tRSet2("amount").Value * -1, CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                    Throw_Total_Footer(ColCount) = MyRound(CDbl(Throw_Total_Footer(ColCount)) + CDbl(tRSet2("amount").Value * -1), CurrencyDecimalPlace)
                                    ColCount = ColCount + 1
                                End If

                                Call AddLVItemTellerel(MastList, ItemLists, RSet("Vchcode").Value, 1, 1, 1, 0)
                                Call AddLVItemTellerel(MastList, ItemLists, RSet("Vchcode").Value, 1, 1, 1, RSet("PartyCode").Value)

                                ' The row's Tag uses the quotation voucher's code, series and type
                                ' from RSet rather than the movement's own voucher, in the same
                                ' form as a main row without clearances.
                                myItems = New ListViewItem(ItemLists)
                                myItems.Tag = RSet("vchcode").Value & ";" & RSet("series").Value & ";" & RSet("vchtype").Value & ";"

                                MastList.Items.Add(myItems)
                                ' Each inner recordset is advanced here and closed when it runs
                                ' out, before the next reference row or quotation line is read.
                                tRSet2.MoveNext()
                            End While
                            tRSet2.Close()
                            tRSet.MoveNext()
                        End While
                        tRSet.Close()

                    End If
                End If
                ' The outer recordset moves on whether or not the line was shown.
                RSet.MoveNext()
            End While
        End If
        ' RicttextFooterTotal receives the list and the collected totals, and its result replaces
        ' Throw_Total_Footer, which the caller sees through ByRef. This step runs for the
        ' parameter-wise path too.
        Throw_Total_Footer = RicttextFooterTotal(MastList, Throw_Total_Footer)
        ' EndUpdate ends the suspended redraw started before the row loop. The details view, grid
        ' lines and full-row selection are set once the rows are in place.
        MastList.EndUpdate()
        MastList.View = View.Details
        MastList.GridLines = True

        MastList.FullRowSelect = True
        ' SplitColumnName is given the "SalesQuotation" key along with the finished list.
        Call SplitColumnName("SalesQuotation", MastList)

        ' reportAbort is left True when a load finishes. Because the row loops leave at their
        ' first record while it is True, it has to be reset before the next load reaches them.
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
