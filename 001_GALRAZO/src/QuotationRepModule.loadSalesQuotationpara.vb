' Builds the sale quotation statement inside a caller's ListView. It sets the heading and filter
' labels, then adds columns according to the report filters and the company's unit, salesman and
' parameter settings. It then runs one SQL query over VchItemRef and writes one row per quotation
' line, or per voucher-and-item group, showing quoted, cleared and pending quantities with
' optional price, amount, due date and child rows for each adjusting entry. Column totals build up
' in the caller's Throw_Total_Footer array at the same index as their column. The caller's
' ReportReload flag and the shared AppGlobals.reportAbort flag let a repeated refresh request or
' an abort stop the work part way.
Partial Public Class QuotationRepModule
    ''' <summary>
    ''' ReportFilters is read by position. Entries 0 to 2 give the account mode, group and name; 3
    ''' to 5 the item mode, group and name; 6 to 8 the MC mode, group and name; 9 to 11 the bin
    ''' mode, MC and bin names; 12 the series; 13 and 14 the date range; 15 the party column
    ''' expression; and 16 the unit mode. Entries 17, 18, 19, 20, 22 and 23 are switches for prices,
    ''' adjustment rows, pending-only, parameter detail, salesmen and due date. Labels and the
    ''' footer array are written in place, and ReportReload is both read and set.
    ''' </summary>
    Public Sub loadSalesQuotationpara(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType at every date cell below. When the two
        ' match, the date goes through AD2BS; otherwise it is printed with the dd-MM-yyyy pattern.
        ' This applies to quotation dates, due dates and adjustment dates alike.
        Const AD_DATE_TYPE As String = CompanyDateTypeAD
        Dim udtParameterConfigMaster As ConfigurationInfo.udtInvParameterSetting

        ' Prevvoucherno holds the voucher number of the last row written, so that consecutive
        ' lines of one voucher show date, number and party only once. Prevdate, despite its name,
        ' also stores the voucher number and decides whether the due date cell is filled.
        Dim Prevvoucherno, Prevparty, Prevdate As String
        ' Both are reset for every record, from mainAdj and mainPend in detail mode or from
        ' mainAdj1 and mainPend1 in grouped mode. pendingAmount decides whether the record passes
        ' the pending-only switch. A non-zero AdjAmount selects the longer drill-down tag for the
        ' row.
        Dim pendingAmount, AdjAmount As Double
        Dim IsPending_Chk As Boolean = False
        Dim Lvi As ListViewItem
        Dim ItemStockRs As ADODB.Recordset
        Dim qrystring As String

        ' With the refresh box checked, a call made while ReportReload is already True builds
        ' nothing. It only sets the shared abort flags, hides the progress bar and returns, so a
        ' build already in its loops sees reportAbort at its next check and stops. Any other call
        ' marks ReportReload True and goes on to rebuild the list from scratch.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar and the form repaint before control returns to
            ' the caller.
            Application.DoEvents()
            Exit Sub
        Else
            ' Setting the flag here means a later call with the refresh box checked takes the
            ' early exit above until the caller clears ReportReload again.
            ReportReload = True
        End If

        LableHading.Text = "Sale Quotation Statements"
        ' Items and columns are both cleared because the column set changes with the filters, and
        ' rows shaped for an older layout would not line up under the new headers.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Runs before any column or row is built. The row loop adds into Throw_Total_Footer slots
        ' and treats a blank slot as zero, and the header labels are set again further down.
        Call blankLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call blankLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim gdMainQty, gdAltQty As Double
        gdMainQty = -1
        gdAltQty = -1

        Dim udtItemGrpMaster As MasterConfig.udtMasterItemGrp

        ' ParGrpCode starts at -1 and becomes a parameter group only for the ONE and GROUP account
        ' modes. ONE looks up the named master and asks for its parameter group, while GROUP looks
        ' up the group name directly. The result picks which captions, and how many parameter
        ' columns, the report shows.
        Dim ParGrpCode As Long = -1
        If ReportFilters(0) = "ONE" Then
            ParGrpCode = AgL.PubMasterDescConn.MasterCode2ParGrpCode(AgL.PubMasterDescConn.MasterName2Code(ReportFilters(2), 6, 0))
        ElseIf ReportFilters(0) = "GROUP" Then
            ParGrpCode = AgL.PubMasterDescConn.MasterName2Code(ReportFilters(1), 5, 0)
        End If

        ' When the loaded item group reports ParameterConfigType 0, the code falls back to the
        ' same -1 that is used when no group applies, before LoadConfigParameter is called.
        udtItemGrpMaster = AgL.PubItemGrpConn.LoadItemGrpMaster(ParGrpCode)
        If udtItemGrpMaster.ParameterConfigType = 0 Then
            ParGrpCode = -1
        End If

        'we have to find number of parameters, to add columns in listview... ParGrpCode should be -1 only in the case of 3 tables... for remaining, it should be actual i.e. worked for normal and voucher wise report...
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
            ' ALL, SELECTED and CATEGORY span many accounts at once. For them -1 is forced even
            ' after the group lookup above, so no single group's parameter set is used.
            ParGrpCode = -1
        End If
        ' The SrNo of this configuration acts as the parameter count. It sizes the P columns added
        ' below and, in detail mode, the para1 to paraN cells each row fills, so headers and cells
        ' stay in step because both read this one structure.
        udtParameterConfigMaster = AgL.PubParameterConn.LoadConfigParameter(ParGrpCode)

        ' Column order is a contract. Each row fills ItemDetail by advancing ColCount in the same
        ' order as these Columns.Add calls, and the ListViewItem maps array slots to columns by
        ' position. A column added or moved here needs the matching step in the main row loop, in
        ' the adjustment loop and in the footer index.
        MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)

        ' NumberOfSaleman values 1, 2 and 3 add that many salesman columns, and any other value
        ' adds none. The row loop tests the same value, so headers and cells stay paired.
        If ReportFilters(22) = "Y" Then
            If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
            End If
            If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
            End If
            If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
            End If
        End If

        ' An SrNo from 1 to 12 adds that many P columns, each headed with its index and a caption
        ' from the configuration. With SrNo 3 the headers are P1, P2 and P3, followed by
        ' ParaCaption1 to ParaCaption3 in brackets. A value outside 1 to 12 adds no parameter
        ' column.
        If ReportFilters(20) = "Y" Then
            If udtParameterConfigMaster.SrNo = 1 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 2 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 3 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 4 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 5 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 6 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 7 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P7(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 8 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P7(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P8(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 9 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P7(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P8(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P9(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 10 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P7(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P8(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P9(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P10(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            ElseIf udtParameterConfigMaster.SrNo = 11 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P7(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P8(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P9(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P10(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P11(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)

            ElseIf udtParameterConfigMaster.SrNo = 12 Then
                MastList.Columns.Add("P1(" & udtParameterConfigMaster.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtParameterConfigMaster.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtParameterConfigMaster.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtParameterConfigMaster.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P6(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P7(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P8(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P9(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P10(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P11(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P12(" & udtParameterConfigMaster.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
        End If

        ' Unit mode "All" gives each enabled unit its own group of columns: unit name, quantity,
        ' cleared and pending, plus a price column when prices are on. The main group is always
        ' present, and the alternate and sub groups follow AltUnit and SubUnit. One Amount column
        ' closes the block. With AltUnit on, SubUnit off and prices on, that is 5 + 5 + 1 = 11
        ' columns.
        If ReportFilters(16) = "All" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
            End If
            ' The alternate and sub groups repeat the main group's shape. Their column positions
            ' therefore shift by four or five for each group that is switched on, and rows and
            ' totals follow that same shift.
            If AgL.PubBaseCurrency.AltUnit = True Then
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then
                    MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
                End If
            End If
            If AgL.PubBaseCurrency.SubUnit = True Then
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then
                    MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
                End If
            End If
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        Else
            ' Any unit mode other than "All" shows only the main unit's four columns. Here Price
            ' and Amount are added together, and only when prices are on, whereas in "All" mode
            ' Amount is present even without prices.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add(" Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If

        ' The due date column sits after the unit block and before the adjustment columns, which
        ' is where both main rows and adjustment rows write their due date cell.
        If ReportFilters(23) = "Y" Then
            MastList.Columns.Add("Due Dated", 100, HorizontalAlignment.Left)
        End If

        ' Adjustment columns show the date and voucher type of each adjusting entry and its
        ' quantities. In "All" mode there is one quantity column per enabled unit, otherwise a
        ' single one, plus an amount column when prices are on.
        If ReportFilters(18) = "Y" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            If ReportFilters(16) = "All" Then
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                If AgL.PubBaseCurrency.AltUnit = True Then
                    MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                End If
                If AgL.PubBaseCurrency.SubUnit = True Then
                    MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            End If
        End If

        ' FormatListView is called only once the column set is final, after every Columns.Add
        ' above.
        Call FormatListView(MastList)

        ' The header labels restate the chosen filters. The unit label shows ReportFilters(16)
        ' exactly as given.
        Lbl_Header2.Text = "Unit : " & ReportFilters(16) & ""

        ' For CATEGORY the label reads the category name from ReportFilters(2), the same slot that
        ' ONE uses for an account name.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1) & ""
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(2) & ""
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2) & ""
        End If

        ' Any MC mode other than ALL and GROUP, SELECTED included, is labelled with the single MC
        ' name held in ReportFilters(8).
        If ReportFilters(6) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7) & ""
        Else : Lbl_Header5.Text = "MC Name : " & ReportFilters(8) & ""
        End If

        ' Any bin mode other than ALL and Under MC is labelled with the bin name in
        ' ReportFilters(11). These labels are set even when bins are disabled and the query skips
        ' the bin filter.
        If ReportFilters(9) = "ALL" Then
            Lbl_Header3.Text = "All Bin"
        ElseIf ReportFilters(9) = "Under MC" Then
            Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10) & ""
        Else : Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ""
        End If

        ' ItemDetail is one reusable row buffer of 51 strings. ColCount is the cursor into it, and
        ' by the end of a row it equals the number of cells written.
        Dim ItemDetail(50) As String
        Dim ColCount As Integer
        ' The previous-row trackers start blank, so the first record shows its date, voucher
        ' number and party.
        Prevvoucherno = ""
        Prevparty = ""
        Prevdate = ""
        pendingAmount = 0
        AdjAmount = 0
        IsPending_Chk = False

        ' ReportFilters(20) = "Y" chooses the detail query, which returns one record per quotation
        ' line with its parameter codes. Otherwise the grouped query sums lines that share
        ' voucher, item, salesmen, units and location. The two queries return different column
        ' names (mainqty versus mainqty1 and so on), and the row loop reads the set that matches
        ' this same switch.
        If ReportFilters(20) = "Y" Then
            ' ReportFilters(15) is placed in the select list as written, as the expression read
            ' from master1 for the party's display column. It must therefore be a valid column
            ' expression. The grouped query uses Name instead.
            qrystring = " select dated,duedate,vchcode,vchtype,vchno,refcode,refno,amount,rectype,bincode,mccode,itemsrno, itemcode, (select  " & ReportFilters(15) & " "
            qrystring = qrystring & " from master1 as m where m.code=VchItemRef.partycode) as partyName,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series, "
            qrystring = qrystring & " (select name from master1 as m where m.code=VchItemRef.itemcode) as itemName, "
            qrystring = qrystring & "  para1, para2, para3, para4, para5, para6, para7, para8, para9, para10, para11, para12, "
            ' Salesman names come from tran2 columns v84, v85 and v86 of the matching line, found
            ' by voucher code, item and line serial number, and are then looked up in master1. A
            ' line with no match yields null, and the row loop leaves that cell blank.
            qrystring = qrystring & "(select name from master1 where code in  (select v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman1,"
            qrystring = qrystring & "(select name from master1 where code in  (select v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman2,"
            qrystring = qrystring & "(select name from master1 where code in  (select v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman3,"
            ' mq, aq and sq total each unit over every line of the voucher. The rows below read
            ' the line's own quantities rather than these totals.
            qrystring = qrystring & " (select sum(mainqty) from vchitemref as v where v.vchcode=vchitemref.vchcode) as mq,"
            qrystring = qrystring & " (select sum(altqty) from vchitemref as v where v.vchcode=vchitemref.vchcode) as aq,"
            qrystring = qrystring & " (select sum(subqty) from vchitemref as v where v.vchcode=vchitemref.vchcode) as sq,"
            ' mainAdj sums the main quantities of method 2 lines that share this line's RefCode
            ' and fall inside the report dates. mainPend sums every line with that RefCode in the
            ' same dates, method 1 and method 2 alike. With a quoted 10 and one adjusting line of
            ' -4 in range, mainAdj is -4 and is shown negated as 4 cleared, and mainPend is 10 +
            ' (-4) = 6.
            qrystring = qrystring & " mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as mainAdj, "
            ' The source line itself meets this RefCode and date test. So a line with no adjusting
            ' entries in range shows a pending quantity equal to its own quantity.
            qrystring = qrystring & " (select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as mainPend, "
            ' Unit names come from the item's master1 columns v1, v4 and v8 for the main,
            ' alternate and sub units, each resolved to a name through a second master1 lookup.
            qrystring = qrystring & " (select name from master1 where code in(select v1 from master1 as m where m.Code=vchitemref.itemcode)) as mUnit, "
            ' The alternate and sub unit figures repeat the main-unit pattern on altqty and
            ' subqty, with the same RefCode, method and date tests.
            qrystring = qrystring & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as altAdj,  "
            qrystring = qrystring & " (select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as altPend, "
            qrystring = qrystring & " (select name from master1 where code in(select v4 from master1 as m where m.Code=vchitemref.itemcode)) as aUnit, "
            qrystring = qrystring & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as subAdj, "
            qrystring = qrystring & " (select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as subPend, "
            qrystring = qrystring & " (select name from master1 where code in(select v8 from master1 as m where m.Code=vchitemref.itemcode)) as sUnit "

            ' Each optional filter below appends a condition that ends in "and", and the fixed
            ' vchtype and method test closes the chain. A new filter must keep that trailing "and"
            ' and be appended before the closing test.
            qrystring = qrystring & " from VchItemRef where "
            ' The series name is turned into a code with MasterSeriesName2Code, and only lines
            ' whose voucher in tran1 carries that series are kept. Choosing "--All Series--" adds
            ' no condition.
            If ReportFilters(12) = "--All Series--" Then
                qrystring = qrystring & ""
            Else
                qrystring = qrystring & " vchcode in (select vchcode from tran1 where seriescode = " & AgL.PubMasterDescConn.MasterSeriesName2Code(ReportFilters(12), 26) & ") and "
            End If

            ' An item mode that matches none of the listed values adds no condition, just as ALL
            ' does.
            If ReportFilters(3) = "ALL" Then
                qrystring = qrystring & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' GROUP keeps items whose parentgrp appears in the list made from
                ' convertToString's text for ReportFilters(4), with -1 written after that text as
                ' the last list entry.
                qrystring = qrystring & " itemcode in (select code from master1 where parentgrp in (" & convertToString(ReportFilters(4)) & "-1)) and  "
            ElseIf ReportFilters(3) = "ONE" Then
                ' ONE resolves the item name in ReportFilters(5) to a single code, and the line's
                ' item must equal it.
                qrystring = qrystring & " itemcode = " & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(5), 6, 0) & " and "
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' SELECTED inserts the comma list held in AppGlobals.TempSelectedItem as it
                ' stands, so that list has to be filled and well formed before the report runs.
                qrystring = qrystring & " itemcode in ( " & AppGlobals.TempSelectedItem & ") and  "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                ' CATEGORY keeps items listed in mastercategory under the category code looked up
                ' from ReportFilters(5).
                qrystring = qrystring & " itemcode in(select mastercode from mastercategory where catecode in (" & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(5), 121, 0) & ")) and "
            End If

            If ReportFilters(0) = "ALL" Then
                qrystring = qrystring & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The party filters mirror the item filters but restrict master1 to mastertype 2.
                ' GROUP builds its list with convertToStringAcc, again followed by -1.
                qrystring = qrystring & " partycode in (select code from master1 where mastertype=2 and parentgrp in (" & convertToStringAcc(ReportFilters(1), False) & "-1)) and "
            ElseIf ReportFilters(0) = "ONE" Then
                ' ONE matches the party by either name or alias. Each single quote in the typed
                ' text is doubled, so a name containing an apostrophe stays inside the SQL
                ' literal.
                qrystring = qrystring & " partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) and "
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' SELECTED uses the code list in AppGlobals.TempSelectedAccount as given. CATEGORY
                ' goes through mastercategory, with the category code looked up from
                ' ReportFilters(2).
                qrystring = qrystring & " partycode in (" & AppGlobals.TempSelectedAccount & ") and "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                qrystring = qrystring & " partycode in(select mastercode from mastercategory where catecode in (" & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(2), 101, 0) & ")) and "
            End If

            ' The bin-mode conditions apply only when EnableBin is on. "Under MC" narrows the
            ' lines to one MC code looked up from ReportFilters(10), and "ONE" narrows them to one
            ' bin code from ReportFilters(11).
            If AgL.PubBaseCurrency.EnableBin = True Then
                If ReportFilters(9) = "ALL" Then
                    qrystring = qrystring & ""
                ElseIf ReportFilters(9) = "Under MC" Then
                    qrystring = qrystring & " mccode = " & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(10), 11, 0) & " and  "
                ElseIf ReportFilters(9) = "ONE" Then
                    qrystring = qrystring & " Bincode = " & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(11), 130, 0) & " and  "
                End If
            End If

            ' The MC filter is independent of the bin filter. Both can add an mccode condition,
            ' and a line must then pass both.
            If ReportFilters(6) = "ALL" Then
                qrystring = qrystring & ""
            ElseIf ReportFilters(6) = "GROUP" Then
                qrystring = qrystring & " mccode in (select code from master1 where mastertype=11 and parentgrp in (" & convertToStringMC(ReportFilters(7)) & "-1)) and "
            ElseIf ReportFilters(6) = "ONE" Then
                qrystring = qrystring & " mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) and "
            ElseIf ReportFilters(6) = "SELECTED" Then
                qrystring = qrystring & " mccode in (" & AppGlobals.TempSelectedMC & ") and "
            End If

            ' vchtype 26 with method 1 selects the quotation lines themselves, while the method 2
            ' lines are what the subqueries count as adjustments. The date range from
            ' ReportFilters(13) and (14) is inclusive at both ends and is formatted by
            ' SqlFormatter.ConvertDate.
            qrystring = qrystring & " vchtype=26 and method =1"
            qrystring = qrystring & " and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & "   "
            ' Sorting by voucher number and then item keeps a voucher's lines together. The
            ' repeated-value blanking in the row loop depends on that order.
            qrystring = qrystring & " order by vchno,itemcode "
        Else
            ' The grouped query wraps the same per-line select in a derived table and sums its
            ' quantity, adjustment, pending and amount columns. One row then stands for all lines
            ' of an item within a voucher that agree on every grouping column.
            qrystring = "   Select  dated,duedate,vchno,partyName,itemName,itemcode,saleman1, saleman2, saleman3,sum(mainqty) as mainqty1,sum(mainAdj) as mainAdj1,sum(mainPend) as mainPend1,mUnit ,"
            qrystring = qrystring & " sum(altqty) as altqty1,sum(altAdj) as altAdj1,sum(altPend) as altPend1,aUnit,sum(subqty) as subqty1,sum(subAdj) as subAdj1,sum(subPend) as subPend1,sUnit,sum(amount) as amount1,vchcode,vchtype,series,bincode,mccode,rectype   from ("
            ' method is carried out of the inner query because the outer where clause tests method
            ' = 1 on the derived table.
            qrystring = qrystring & " select dated,duedate,vchcode,vchtype,vchno,refcode,refno,amount,rectype,bincode,mccode,itemsrno, itemcode,method,"
            ' The party name here is master1.Name; the ReportFilters(15) expression is used only
            ' by the detail query.
            qrystring = qrystring & " (select  Name  from master1 as m where m.code=VchItemRef.partycode) as partyName,"
            qrystring = qrystring & " (select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,  "
            qrystring = qrystring & " (select name from master1 as m where m.code=VchItemRef.itemcode) as itemName,"
            qrystring = qrystring & "  (select name from master1 where code in  (select v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman1,"
            qrystring = qrystring & " (select name from master1 where code in  (select v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman2,"
            qrystring = qrystring & " (select name from master1 where code in  (select v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman3,"
            qrystring = qrystring & " mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2  and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as mainAdj, "
            qrystring = qrystring & " (select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as mainPend,  "
            qrystring = qrystring & " (select name from master1 where code in(select v1 from master1 as m where m.Code=vchitemref.itemcode)) as mUnit,  "
            qrystring = qrystring & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as altAdj,   "
            qrystring = qrystring & " (select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as altPend,  "
            qrystring = qrystring & " (select name from master1 where code in(select v4 from master1 as m where m.Code=vchitemref.itemcode)) as aUnit,  "
            qrystring = qrystring & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as subAdj,  "
            qrystring = qrystring & " (select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & " ) as subPend, "
            qrystring = qrystring & " (select name from master1 where code in(select v8 from master1 as m where m.Code=vchitemref.itemcode)) as sUnit  "
            ' The where clause applies to the derived table v, so every condition refers to the
            ' inner column names. It is built from the same fragments as the detail query and
            ' closed the same way.
            qrystring = qrystring & "  from VchItemRef) as v where"
            If ReportFilters(12) = "--All Series--" Then
                qrystring = qrystring & ""
            Else
                qrystring = qrystring & " vchcode in (select vchcode from tran1 where seriescode = " & AgL.PubMasterDescConn.MasterSeriesName2Code(ReportFilters(12), 26) & ") and "
            End If

            If ReportFilters(3) = "ALL" Then
                qrystring = qrystring & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                qrystring = qrystring & " itemcode in (select code from master1 where parentgrp in (" & convertToString(ReportFilters(4)) & "-1)) and  "
            ElseIf ReportFilters(3) = "ONE" Then
                qrystring = qrystring & " itemcode = " & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(5), 6, 0) & " and "
            ElseIf ReportFilters(3) = "SELECTED" Then
                qrystring = qrystring & " itemcode in ( " & AppGlobals.TempSelectedItem & ") and  "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                qrystring = qrystring & " itemcode in(select mastercode from mastercategory where catecode in (" & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(5), 121, 0) & ")) and "
            End If

            If ReportFilters(0) = "ALL" Then
                qrystring = qrystring & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                qrystring = qrystring & " partycode in (select code from master1 where mastertype=2 and parentgrp in (" & convertToStringAcc(ReportFilters(1), False) & "-1)) and "
            ElseIf ReportFilters(0) = "ONE" Then
                qrystring = qrystring & " partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) and "
            ElseIf ReportFilters(0) = "SELECTED" Then
                qrystring = qrystring & " partycode in (" & AppGlobals.TempSelectedAccount & ") and "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                qrystring = qrystring & " partycode in(select mastercode from mastercategory where catecode in (" & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(2), 101, 0) & ")) and "
            End If

            If AgL.PubBaseCurrency.EnableBin = True Then
                If ReportFilters(9) = "ALL" Then
                    qrystring = qrystring & ""
                ElseIf ReportFilters(9) = "Under MC" Then
                    qrystring = qrystring & " mccode = " & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(10), 11, 0) & " and  "
                ElseIf ReportFilters(9) = "ONE" Then
                    qrystring = qrystring & " Bincode = " & AgL.PubMasterDescConn.MasterName2Code(ReportFilters(11), 130, 0) & " and  "
                End If
            End If

            If ReportFilters(6) = "ALL" Then
                qrystring = qrystring & ""
            ElseIf ReportFilters(6) = "GROUP" Then
                qrystring = qrystring & " mccode in (select code from master1 where mastertype=11 and parentgrp in (" & convertToStringMC(ReportFilters(7)) & "-1)) and "
            ElseIf ReportFilters(6) = "ONE" Then
                qrystring = qrystring & " mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) and "
            ElseIf ReportFilters(6) = "SELECTED" Then
                qrystring = qrystring & " mccode in (" & AppGlobals.TempSelectedMC & ") and "
            End If

            qrystring = qrystring & " vchtype=26 and method =1"
            qrystring = qrystring & " and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & "   "
            ' Grouping by voucher, item, salesmen, units, series, bin, MC and rectype merges lines
            ' of one item in one voucher. For example, lines of 3 and 5 units worth 300 and 500
            ' become one row with mainqty1 8 and amount1 800. Because mainPend is summed per line,
            ' each line's RefCode total is added into the group's mainPend1.
            qrystring = qrystring & "  group by dated,duedate,vchno,partyName,itemName,itemcode,saleman1, saleman2, saleman3,mUnit,aUnit,sUnit,vchcode,vchtype,series,bincode,mccode,rectype  order by vchno,itemcode"
        End If

        ItemStockRs = New ADODB.Recordset
        ' RunSqlQueryReturn supplies the recordset the loop reads, replacing the empty one created
        ' on the line before.
        ItemStockRs = AgL.PubConn.RunSqlQueryReturn(qrystring, 1)
        ' ProgressCounter starts at 1 and rises once for every record read, whether or not the
        ' record passes the pending test.
        ProgressCounter = 1
        ' BeginUpdate holds back repainting while rows go in. The abort exits inside the loops and
        ' the normal end both call EndUpdate, so the list is redrawn either way.
        MastList.BeginUpdate()
        While Not ItemStockRs.EOF
            ' reportAbort is checked before each record, so an abort or refresh request set
            ' elsewhere ends the build at the next record. Rows already added stay in the list.
            If AppGlobals.reportAbort = True Then MastList.EndUpdate() : Exit Sub
            ' The bar shows the share of records reached so far: the 3rd record of 12 gives 3 / 12
            ' * 100 = 25.
            PrgressBar.Value = (ProgressCounter / ItemStockRs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            ' Slots 0 to 31 are cleared so that any cell this record leaves unset, such as a null
            ' salesman or a null cleared quantity, shows blank rather than the previous row's
            ' text.
            ItemDetail(0) = ""
            ItemDetail(1) = ""
            ItemDetail(2) = ""
            ItemDetail(3) = ""
            ItemDetail(4) = ""
            ItemDetail(5) = ""
            ItemDetail(6) = ""
            ItemDetail(7) = ""
            ItemDetail(8) = ""
            ItemDetail(9) = ""
            ItemDetail(10) = ""
            ItemDetail(11) = ""
            ItemDetail(12) = ""
            ItemDetail(13) = ""
            ItemDetail(14) = ""
            ItemDetail(15) = ""
            ItemDetail(16) = ""
            ItemDetail(17) = ""
            ItemDetail(18) = ""
            ItemDetail(19) = ""
            ItemDetail(20) = ""
            ItemDetail(21) = ""
            ItemDetail(22) = ""
            ItemDetail(23) = ""
            ItemDetail(24) = ""
            ItemDetail(25) = ""
            ItemDetail(26) = ""
            ItemDetail(27) = ""
            ItemDetail(28) = ""
            ItemDetail(29) = ""
            ItemDetail(30) = ""
            ItemDetail(31) = ""

            ' Each record starts writing at slot 0. Its adjustment figures start at zero, so a
            ' null subquery result counts as no adjustment and no pending quantity.
            ColCount = 0
            pendingAmount = 0
            AdjAmount = 0
            ' Detail mode reads the per-line mainAdj and mainPend, and grouped mode reads the
            ' summed mainAdj1 and mainPend1. The names must match the query chosen earlier by the
            ' same switch.
            If ReportFilters(20) = "Y" Then
                If Not IsDBNull(ItemStockRs.Fields("mainAdj").Value) Then
                    AdjAmount = CDbl(ItemStockRs.Fields("mainAdj").Value)
                End If
                If Not IsDBNull(ItemStockRs.Fields("mainPend").Value) Then
                    pendingAmount = CDbl(ItemStockRs.Fields("mainPend").Value)
                End If
            Else
                If Not IsDBNull(ItemStockRs.Fields("mainAdj1").Value) Then
                    AdjAmount = CDbl(ItemStockRs.Fields("mainAdj1").Value)
                End If
                If Not IsDBNull(ItemStockRs.Fields("mainPend1").Value) Then
                    pendingAmount = CDbl(ItemStockRs.Fields("mainPend1").Value)
                End If
            End If
            ' ReportFilters(19) = "N" lets every record through. Any other value keeps only
            ' records whose main pending quantity is above zero, so a line with pending 0 is
            ' skipped together with its adjustment rows.
            IsPending_Chk = False
            If ReportFilters(19) = "N" Then
                IsPending_Chk = True
            Else
                If pendingAmount > 0 Then
                    IsPending_Chk = True
                End If
            End If
            ' A record that fails the pending test produces no row at all, and none of its values
            ' are added to the totals.
            If IsPending_Chk = True Then

                ' Detail rows fill their cells in column order: date, voucher, party and item,
                ' then salesmen, parameters, the unit block and the due date. Adjustment rows,
                ' when asked for, follow underneath.
                If ReportFilters(20) = "Y" Then
                    ' Date, voucher number and party are written only on the first record of a
                    ' voucher. Later lines of the same voucher get blanks there but still advance
                    ' ColCount by three, so the item lands in the fourth column.
                    If Prevvoucherno <> ItemStockRs.Fields("vchno").Value Then
                        If AppGlobals.Comp_CompanyDateType = AD_DATE_TYPE Then
                            ItemDetail(ColCount) = AD2BS(CDate(ItemStockRs.Fields("dated").Value))
                        Else
                            ItemDetail(ColCount) = Format(ItemStockRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = Trim(ItemStockRs.Fields("vchno").Value)
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = ItemStockRs.Fields("partyName").Value
                        ColCount = ColCount + 1
                    Else
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    ' Prevvoucherno is updated after the comparison whether or not the cells were
                    ' blanked, so the next record is compared against this one.
                    Prevvoucherno = ItemStockRs.Fields("vchno").Value
                    ItemDetail(ColCount) = ItemStockRs.Fields("itemName").Value
                    ColCount = ColCount + 1

                    ' A salesman cell is filled only when the name is not null, but ColCount moves
                    ' on either way, so later cells keep their columns.
                    If ReportFilters(22) = "Y" Then
                        If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                            If Not IsDBNull(ItemStockRs.Fields("saleman1").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                        End If
                        If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                            If Not IsDBNull(ItemStockRs.Fields("saleman1").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("saleman2").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman2").Value
                            End If
                            ColCount = ColCount + 1
                        End If
                        If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                            If Not IsDBNull(ItemStockRs.Fields("saleman1").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("saleman2").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman2").Value
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("saleman3").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman3").Value
                            End If
                            ColCount = ColCount + 1
                        End If
                    End If

                    ' Each parameter code from para1 to paraN is turned into its display name
                    ' through MasterParameterCode2Name. N is the SrNo that also sized the P
                    ' columns, so the cells match those headers one for one.
                    If ReportFilters(20) = "Y" Then
                        If udtParameterConfigMaster.SrNo = 1 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 2 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 3 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 4 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 5 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 6 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 7 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para7").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 8 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para7").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para8").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 9 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para7").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para8").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para9").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 10 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para7").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para8").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para9").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para10").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 11 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para7").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para8").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para9").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para10").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para11").Value)
                            ColCount = ColCount + 1
                        ElseIf udtParameterConfigMaster.SrNo = 12 Then
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para1").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para2").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para3").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para4").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para5").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para6").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para7").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para8").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para9").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para10").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para11").Value)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = AgL.PubMasterDescConn.MasterParameterCode2Name(ItemStockRs.Fields("para12").Value)

                            ColCount = ColCount + 1
                        End If
                    End If

                    ' "All" mode writes the main group first: unit name, quantity, cleared and
                    ' pending, then price when prices are on. This mirrors the header order
                    ' exactly.
                    If ReportFilters(16) = "All" Then
                        ItemDetail(ColCount) = ItemStockRs.Fields("mUnit").Value
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainqty").Value), 2)

                        ' Totals live in Throw_Total_Footer at the same index as their column. A
                        ' blank slot is set to 0 first so that CDbl can read it, then the value is
                        ' added and the sum is stored back through NumberToWords.FormatDecimal
                        ' with 2 places. Quantities of 2 and then 3.5 in this column leave a
                        ' running total of 5.5.
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainqty").Value), 2)

                        ColCount = ColCount + 1
                        ' The cleared quantity is the adjustment sum negated, so an adjustment of
                        ' -4 shows as 4 and adds 4 to the total. When mainAdj is null the cell
                        ' stays blank and nothing is added.
                        If Not IsDBNull(ItemStockRs.Fields("mainAdj").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainAdj").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainAdj").Value * -1), 2)

                        End If
                        ColCount = ColCount + 1
                        ' The pending quantity is shown as returned, and it is totalled only when
                        ' it is not null.
                        If Not IsDBNull(ItemStockRs.Fields("mainPend").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainPend").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainPend").Value), 2)

                        End If

                        ColCount = ColCount + 1
                        ' Price is the line amount divided by its main quantity: 500 over 4 units
                        ' gives 125.
                        If ReportFilters(17) = "Y" Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount").Value / ItemStockRs.Fields("mainqty").Value), 2)
                            ColCount = ColCount + 1
                        End If
                        ' The alternate group repeats the main pattern on altqty, altAdj and
                        ' altPend, with price taken as amount over altqty. It is written only when
                        ' AltUnit is on, matching the headers.
                        If AgL.PubBaseCurrency.AltUnit = True Then
                            ItemDetail(ColCount) = ItemStockRs.Fields("aUnit").Value
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("altqty").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("altqty").Value), 2)

                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("altAdj").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("altAdj").Value * -1), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("altAdj").Value * -1), 2)

                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("altPend").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("altPend").Value), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("altPend").Value), 2)

                            End If
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount").Value / ItemStockRs.Fields("altqty").Value), 2)
                                ColCount = ColCount + 1
                            End If
                        End If
                        ' The sub-unit group repeats the same pattern on subqty, subAdj and
                        ' subPend, with price taken as amount over subqty, and is written only
                        ' when SubUnit is on.
                        If AgL.PubBaseCurrency.SubUnit = True Then
                            ItemDetail(ColCount) = ItemStockRs.Fields("sUnit").Value
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("subqty").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("subqty").Value), 2)

                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("subAdj").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("subAdj").Value * -1), 2)
                                ' Val returns 0 for a blank slot, so this total is added without a
                                ' separate blank check.
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Val(Throw_Total_Footer(ColCount))) + CDbl(ItemStockRs.Fields("subAdj").Value * -1), 2)
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("subPend").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("subPend").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("subPend").Value), 2)
                            End If
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount").Value / ItemStockRs.Fields("subqty").Value), 2)
                                ColCount = ColCount + 1
                            End If
                        End If
                        ' The Amount cell takes the field as returned, while its column total is
                        ' kept through FormatDecimal like the others.
                        ItemDetail(ColCount) = ItemStockRs.Fields("amount").Value
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("amount").Value), 2)
                        ColCount = ColCount + 1

                    Else
                        ' In any unit mode other than "All" only main-unit figures are written.
                        ' Price and amount come as a pair, and only when prices are on, matching
                        ' the two headers added for that case.
                        ItemDetail(ColCount) = ItemStockRs.Fields("mUnit").Value
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainqty").Value), 2)


                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainqty").Value), 2)

                        ColCount = ColCount + 1
                        If Not IsDBNull(ItemStockRs.Fields("mainAdj").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainAdj").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainAdj").Value * -1), 2)

                        End If
                        ColCount = ColCount + 1
                        If Not IsDBNull(ItemStockRs.Fields("mainPend").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainPend").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainPend").Value), 2)

                        End If
                        ColCount = ColCount + 1
                        If ReportFilters(17) = "Y" Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount").Value / ItemStockRs.Fields("mainqty").Value), 2)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount").Value), 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("amount").Value), 2)
                            ColCount = ColCount + 1
                        End If
                    End If

                    ' The due date cell is filled only on the first record of a voucher, tracked
                    ' through Prevdate, which holds the voucher number. Later lines get a blank
                    ' cell so the adjustment columns after it keep their place.
                    If Prevdate <> ItemStockRs.Fields("vchno").Value Then
                        If ReportFilters(23) = "Y" Then
                            If AppGlobals.Comp_CompanyDateType = AD_DATE_TYPE Then
                                ItemDetail(ColCount) = AD2BS(CDate(ItemStockRs.Fields("duedate").Value))
                            Else
                                ItemDetail(ColCount) = Format(ItemStockRs.Fields("duedate").Value, "dd-MM-yyyy")
                            End If
                            ColCount = ColCount + 1
                        End If
                    Else
                        If ReportFilters(23) = "Y" Then
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                    End If
                    Prevdate = ItemStockRs.Fields("vchno").Value
                    ' databaseToListview receives the filled row and the voucher code before the
                    ' ListViewItem is built from the same array.
                    Call databaseToListview(MastList, ItemDetail, CLng(ItemStockRs.Fields("Vchcode").Value), 1, 1, 1, 0)
                    ' The ListViewItem constructor copies the array's strings into its subitems,
                    ' so refilling ItemDetail for the next record does not change this row.
                    Lvi = New ListViewItem(ItemDetail)
                    ' A record with any adjustment gets a semicolon-separated tag that starts with
                    ' "SalesQuotationdet". It then carries the party, item, MC and bin names, the
                    ' voucher code, both report dates, filters 15 to 17, rectype and filter 20, in
                    ' that fixed order.
                    If Not AdjAmount = 0 Then
                        Lvi.Tag = "SalesQuotationdet;" & ItemStockRs.Fields("partyName").Value & ";" & ItemStockRs.Fields("itemName").Value & ";" & AgL.PubMasterDescConn.MasterCode2Name(CLng(ItemStockRs.Fields("mccode").Value)) & ";" & AgL.PubMasterDescConn.MasterCode2Name(CLng(ItemStockRs.Fields("bincode").Value)) & ";" & ItemStockRs.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ItemStockRs.Fields("rectype").Value & ";" & ReportFilters(20) & ";"
                    Else
                        ' A record with no adjustment gets the short tag of voucher code, series
                        ' and voucher type, each followed by a semicolon.
                        Lvi.Tag = ItemStockRs.Fields("vchcode").Value & ";" & ItemStockRs.Fields("series").Value & ";" & ItemStockRs.Fields("vchtype").Value & ";"
                    End If
                    MastList.Items.Add(Lvi)
                Else
                    ' Grouped rows follow the detail layout, except that no parameter cells are
                    ' written and every figure comes from the summed columns whose names end in 1.
                    If Prevvoucherno <> ItemStockRs.Fields("vchno").Value Then
                        If AppGlobals.Comp_CompanyDateType = AD_DATE_TYPE Then
                            ItemDetail(ColCount) = AD2BS(CDate(ItemStockRs.Fields("dated").Value))
                        Else
                            ItemDetail(ColCount) = Format(ItemStockRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = Trim(ItemStockRs.Fields("vchno").Value)
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = ItemStockRs.Fields("partyName").Value
                        ColCount = ColCount + 1
                    Else
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1
                    End If
                    Prevvoucherno = ItemStockRs.Fields("vchno").Value
                    ItemDetail(ColCount) = ItemStockRs.Fields("itemName").Value
                    ColCount = ColCount + 1

                    If ReportFilters(22) = "Y" Then
                        If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                            If Not IsDBNull(ItemStockRs.Fields("saleman1").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                        End If
                        If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                            If Not IsDBNull(ItemStockRs.Fields("saleman1").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("saleman2").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman2").Value
                            End If
                            ColCount = ColCount + 1
                        End If
                        If AgL.PubSalesManConfig.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                            If Not IsDBNull(ItemStockRs.Fields("saleman1").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman1").Value
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("saleman2").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman2").Value
                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("saleman3").Value) Then
                                ItemDetail(ColCount) = ItemStockRs.Fields("saleman3").Value
                            End If
                            ColCount = ColCount + 1
                        End If
                    End If

                    ' "All" mode here mirrors the detail branch, cell for cell, using mainqty1,
                    ' mainAdj1 and mainPend1 and the alternate and sub sums.
                    If ReportFilters(16) = "All" Then
                        ItemDetail(ColCount) = ItemStockRs.Fields("mUnit").Value
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainqty1").Value), 2)

                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainqty1").Value), 2)

                        ColCount = ColCount + 1
                        If Not IsDBNull(ItemStockRs.Fields("mainAdj1").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainAdj1").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainAdj1").Value * -1), 2)

                        End If
                        ColCount = ColCount + 1
                        If Not IsDBNull(ItemStockRs.Fields("mainPend1").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainPend1").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainPend1").Value), 2)

                        End If
                        ColCount = ColCount + 1
                        If ReportFilters(17) = "Y" Then
                            ' Price is the summed amount over the summed quantity, so merged lines
                            ' of 3 and 5 units worth 800 show 800 / 8 = 100.
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount1").Value / ItemStockRs.Fields("mainqty1").Value), 2)
                            ColCount = ColCount + 1
                        End If
                        If AgL.PubBaseCurrency.AltUnit = True Then
                            ItemDetail(ColCount) = ItemStockRs.Fields("aUnit").Value
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("altqty1").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("altqty1").Value), 2)

                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("altAdj1").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("altAdj1").Value * -1), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("altAdj1").Value * -1), 2)

                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("altPend1").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("altPend1").Value), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("altPend1").Value), 2)

                            End If
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount1").Value / ItemStockRs.Fields("altqty1").Value), 2)
                                ColCount = ColCount + 1
                            End If
                        End If
                        If AgL.PubBaseCurrency.SubUnit = True Then
                            ItemDetail(ColCount) = ItemStockRs.Fields("sUnit").Value
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("subqty1").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("subqty1").Value), 2)

                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("subAdj1").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("subAdj1").Value * -1), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("subAdj1").Value * -1), 2)

                            End If
                            ColCount = ColCount + 1
                            If Not IsDBNull(ItemStockRs.Fields("subPend1").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("subPend1").Value), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("subPend1").Value), 2)

                            End If
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount1").Value / ItemStockRs.Fields("subqty1").Value), 2)
                                ColCount = ColCount + 1
                            End If
                        End If
                        ' The group's summed amount closes the unit block and is added to its
                        ' column total.
                        ItemDetail(ColCount) = ItemStockRs.Fields("amount1").Value

                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("amount1").Value), 2)

                        ColCount = ColCount + 1

                    Else
                        ' Outside "All" mode the grouped row writes only main-unit sums, with
                        ' price and amount as a pair when prices are on.
                        ItemDetail(ColCount) = ItemStockRs.Fields("mUnit").Value
                        ColCount = ColCount + 1
                        ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainqty1").Value), 2)


                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainqty1").Value), 2)

                        ColCount = ColCount + 1
                        If Not IsDBNull(ItemStockRs.Fields("mainAdj1").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainAdj1").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainAdj1").Value * -1), 2)

                        End If
                        ColCount = ColCount + 1
                        If Not IsDBNull(ItemStockRs.Fields("mainPend1").Value) Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("mainPend1").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("mainPend1").Value), 2)

                        End If
                        ColCount = ColCount + 1
                        If ReportFilters(17) = "Y" Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount1").Value / ItemStockRs.Fields("mainqty1").Value), 2)
                            ColCount = ColCount + 1
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemStockRs.Fields("amount1").Value), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemStockRs.Fields("amount1").Value), 2)

                            ColCount = ColCount + 1
                        End If
                    End If

                    ' Due-date handling matches the detail branch and is keyed on the voucher
                    ' number through Prevdate.
                    If Prevdate <> ItemStockRs.Fields("vchno").Value Then
                        If ReportFilters(23) = "Y" Then
                            If AppGlobals.Comp_CompanyDateType = AD_DATE_TYPE Then
                                ItemDetail(ColCount) = AD2BS(CDate(ItemStockRs.Fields("duedate").Value))
                            Else
                                ItemDetail(ColCount) = Format(ItemStockRs.Fields("duedate").Value, "dd-MM-yyyy")
                            End If
                            ColCount = ColCount + 1
                        End If
                    Else
                        If ReportFilters(23) = "Y" Then
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                    End If
                    Prevdate = ItemStockRs.Fields("vchno").Value
                    Call databaseToListview(MastList, ItemDetail, CLng(ItemStockRs.Fields("Vchcode").Value), 1, 1, 1, 0)
                    Lvi = New ListViewItem(ItemDetail)
                    ' Tag choice matches the detail branch. AdjAmount here comes from mainAdj1, so
                    ' any adjustment within the group selects the long tag.
                    If Not AdjAmount = 0 Then
                        Lvi.Tag = "SalesQuotationdet;" & ItemStockRs.Fields("partyName").Value & ";" & ItemStockRs.Fields("itemName").Value & ";" & AgL.PubMasterDescConn.MasterCode2Name(CLng(ItemStockRs.Fields("mccode").Value)) & ";" & AgL.PubMasterDescConn.MasterCode2Name(CLng(ItemStockRs.Fields("bincode").Value)) & ";" & ItemStockRs.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ItemStockRs.Fields("rectype").Value & ";" & ReportFilters(20) & ";"
                    Else
                        Lvi.Tag = ItemStockRs.Fields("vchcode").Value & ";" & ItemStockRs.Fields("series").Value & ";" & ItemStockRs.Fields("vchtype").Value & ";"
                    End If
                    MastList.Items.Add(Lvi)
                End If


                ' ReportFilters(18) = "Y" adds one row for each adjusting entry, placed directly
                ' after the main row it belongs to.
                If ReportFilters(18) = "Y" Then
                    ' In detail mode the adjusting entries are the method 2 lines that share this
                    ' line's RefCode and fall inside the report dates.
                    If ReportFilters(20) = "Y" Then
                        qrystring = "select dated,vchtype,vchcode, mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2) as mainAdj, "
                        qrystring = qrystring & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2) as altAdj,"
                        qrystring = qrystring & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2) as subAdj,"
                        qrystring = qrystring & " amount,narration  from VchItemRef where RefCode =" & ItemStockRs.Fields("refcode").Value & " and method =2 "
                        qrystring = qrystring & "  and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & ""
                    Else
                        ' In grouped mode the entries are the method 2 lines of the same item code
                        ' inside the report dates, matched by item code and date only.
                        qrystring = "   select dated,vchtype,vchcode, mainqty,itemcode,"
                        qrystring = qrystring & " (select sum(mainqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as mainAdj,  altqty,"
                        qrystring = qrystring & " (select sum(altqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as altAdj, subqty,"
                        qrystring = qrystring & " (select sum(subqty) from vchitemref as m where m.itemcode =vchitemref.itemcode and method=2) as subAdj, amount,narration "
                        qrystring = qrystring & " from VchItemRef where   method =2 and itemcode =" & ItemStockRs.Fields("itemcode").Value & ""
                        qrystring = qrystring & "  and dated>=" & SqlFormatter.ConvertDate(CDate(ReportFilters(13)), 0, False) & "  and dated<=" & SqlFormatter.ConvertDate(CDate(ReportFilters(14)), 0, False) & ""
                    End If
                    ' Each main record gets its own adjustment recordset, which is closed once its
                    ' rows are added.
                    Dim ItemAdjRs As ADODB.Recordset
                    ItemAdjRs = New ADODB.Recordset

                    ItemAdjRs = AgL.PubConn.RunSqlQueryReturn(qrystring, 1)
                    While Not ItemAdjRs.EOF
                        ' The abort check is repeated here so that a long run of adjustments also
                        ' stops at the next entry.
                        If AppGlobals.reportAbort = True Then MastList.EndUpdate() : Exit Sub
                        ' Clears the row buffer so the adjustment row starts with blank cells in
                        ' the slots it does not write.
                        ItemDetail(0) = ""
                        ItemDetail(1) = ""
                        ItemDetail(2) = ""
                        ItemDetail(3) = ""
                        ItemDetail(4) = ""
                        ItemDetail(5) = ""
                        ItemDetail(6) = ""
                        ItemDetail(7) = ""
                        ItemDetail(8) = ""
                        ItemDetail(9) = ""
                        ItemDetail(10) = ""
                        ItemDetail(11) = ""
                        ItemDetail(12) = ""
                        ItemDetail(13) = ""
                        ItemDetail(14) = ""
                        ItemDetail(15) = ""
                        ItemDetail(16) = ""
                        ItemDetail(17) = ""
                        ItemDetail(18) = ""
                        ItemDetail(19) = ""
                        ItemDetail(20) = ""
                        ItemDetail(21) = ""
                        ItemDetail(22) = ""
                        ItemDetail(23) = ""
                        ItemDetail(24) = ""
                        ItemDetail(25) = ""
                        ItemDetail(26) = ""
                        ItemDetail(27) = ""
                        ItemDetail(28) = ""
                        ItemDetail(29) = ""
                        ItemDetail(30) = ""

                        ' The first four cells, under date, voucher, party and item, are left
                        ' blank so the adjustment reads as a child of the row above.
                        ColCount = 0
                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1

                        ItemDetail(ColCount) = ""
                        ColCount = ColCount + 1

                        ' Parameter cells are blanked for SrNo values 1 to 5, keeping the
                        ' adjustment figures under their own headers in those layouts.
                        If ReportFilters(20) = "Y" Then
                            If udtParameterConfigMaster.SrNo = 1 Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            ElseIf udtParameterConfigMaster.SrNo = 2 Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            ElseIf udtParameterConfigMaster.SrNo = 3 Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            ElseIf udtParameterConfigMaster.SrNo = 4 Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            ElseIf udtParameterConfigMaster.SrNo = 5 Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            End If
                        End If

                        ' Unit mode "All" writes one blank per unit column built above: the main group of
                        ' four, the alternate and sub groups when those units are on, each with one more when
                        ' prices are shown, then one for Amount.
                        If ReportFilters(16) = "All" Then
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            End If

                            If AgL.PubBaseCurrency.AltUnit = True Then
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            End If
                            End If

                            If AgL.PubBaseCurrency.SubUnit = True Then
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1
                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            End If
                            End If

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                        Else
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1

                            If ReportFilters(17) = "Y" Then
                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1

                                ItemDetail(ColCount) = ""
                                ColCount = ColCount + 1
                            End If
                        End If

                        ' When due dates are shown a blank is kept in that column, so the
                        ' adjustment date lands under the second "Date" header.
                        If ReportFilters(23) = "Y" Then
                            ItemDetail(ColCount) = ""
                            ColCount = ColCount + 1
                        End If
                        ' The adjusting entry's own date uses the same company date-type choice as
                        ' the quotation date.
                        If AppGlobals.Comp_CompanyDateType = AD_DATE_TYPE Then
                            ItemDetail(ColCount) = AD2BS(CDate(ItemAdjRs.Fields("dated").Value))
                        Else
                            ItemDetail(ColCount) = Format(ItemAdjRs.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        ColCount = ColCount + 1
                        ' Vchtype2ShortName turns the adjusting voucher's type into the short
                        ' label shown under "Adj. By".
                        ItemDetail(ColCount) = AgL.PubMasterDescConn.Vchtype2ShortName(CLng(ItemAdjRs.Fields("vchtype").Value))
                        ColCount = ColCount + 1
                        ' Adjustment quantities are shown negated, like the cleared column. In
                        ' "All" mode the main figure always takes a cell, and the alternate and
                        ' sub figures follow only when enabled, each total kept at its own column
                        ' index. An adjusting line of -4 shows 4 and adds 4 to that column's
                        ' total.
                        If ReportFilters(16) = "All" Then
                            If Not IsDBNull(ItemAdjRs.Fields("mainqty").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemAdjRs.Fields("mainqty").Value * -1), 2)


                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemAdjRs.Fields("mainqty").Value * -1), 2)

                            End If
                            ColCount = ColCount + 1
                            ' The alternate cell and its ColCount step sit inside the AltUnit
                            ' test, so with AltUnit off the sub figure moves into the next column,
                            ' matching the headers.
                            If AgL.PubBaseCurrency.AltUnit = True Then
                                If Not IsDBNull(ItemAdjRs.Fields("altqty").Value) Then
                                    ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemAdjRs.Fields("altqty").Value * -1), 2)


                                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                    Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemAdjRs.Fields("altqty").Value * -1), 2)

                                End If
                                ColCount = ColCount + 1
                            End If
                            If AgL.PubBaseCurrency.SubUnit = True Then
                                If Not IsDBNull(ItemAdjRs.Fields("subqty").Value) Then
                                    ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemAdjRs.Fields("subqty").Value * -1), 2)


                                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                    Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemAdjRs.Fields("subqty").Value * -1), 2)

                                End If
                                ColCount = ColCount + 1
                            End If
                        Else
                            ' Outside "All" mode a single adjustment quantity column takes the
                            ' main figure.
                            If Not IsDBNull(ItemAdjRs.Fields("mainqty").Value) Then
                                ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemAdjRs.Fields("mainqty").Value * -1), 2)

                                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                                Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemAdjRs.Fields("mainqty").Value * -1), 2)

                            End If
                            ColCount = ColCount + 1
                        End If
                        ' With prices on, the entry's amount is shown negated and totalled under
                        ' "Adj. Amt.".
                        If ReportFilters(17) = "Y" Then
                            ItemDetail(ColCount) = NumberToWords.FormatDecimal(CDbl(ItemAdjRs.Fields("amount").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = NumberToWords.FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(ItemAdjRs.Fields("amount").Value * -1), 2)

                            ColCount = ColCount + 1
                        End If
                        ' Adjustment rows are passed to databaseToListview with the source
                        ' voucher's code. They carry that voucher's short tag of code, series and
                        ' type, never the drill-down form.
                        Call databaseToListview(MastList, ItemDetail, CLng(ItemStockRs.Fields("Vchcode").Value), 1, 1, 1, 0)
                        Lvi = New ListViewItem(ItemDetail)
                        Lvi.Tag = ItemStockRs.Fields("vchcode").Value & ";" & ItemStockRs.Fields("series").Value & ";" & ItemStockRs.Fields("vchtype").Value & ";"
                        MastList.Items.Add(Lvi)
                        ItemAdjRs.MoveNext()
                    End While
                    ' The recordset is closed before the next main record is read.
                    ItemAdjRs.Close()

                End If
            End If
            ' MoveNext runs even when the record failed the pending test, so each record is
            ' visited once.
            ItemStockRs.MoveNext()
        End While
        ' Display settings are applied after all rows are in and repainting has resumed.
        MastList.EndUpdate()
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' ListviewSort receives the "SalesQuotation" key and the filled list after every row has
        ' been added.
        ListviewSort("SalesQuotation", MastList)
        ' The build ends by setting reportAbort and hiding the progress bar, the same state the
        ' early refresh exit leaves.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
