' Builds a one-item, all-parties purchase analysis in a ListView, with one row per party found in
' tran1 under vchtype 2 or 10, showing the chosen item's quantities, amounts, tax and voucher
' counts for a date range. loadPurchaseOneItemAllParties first writes the header labels and builds
' the column set from ReportFilters. It then runs one party query and, for each party, a single
' aggregate query whose aliased columns are read into local figures. Row values are written into
' RowString in the same order the columns were added, and the same index accumulates running
' column totals in the caller's Throw_Total_Footer array. Reload, progress and abort state are
' shared through the ByRef ReportReload flag, the progress bar and AppGlobals.reportAbort and
' AppGlobals.tmpentercnt. Option Strict Off is what lets the Object entries of ReportFilters be
' compared with strings, and lets the string footer slots and the String showdata take numeric and
' Boolean values without casts.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class PurAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 item name, 1 Y/N Material Center filter, 2 its name, 3
    ''' and 4 the from and to dates, 5 the mode string, 6 passed to MasterColumnName for the party
    ''' name, 7 address, 8 GST/PAN column, 9 list every party, 10 tax columns, 11 voucher-count
    ''' columns and 14 amount columns. Entries 12 and 13 only travel in the row tag.
    ''' Throw_Total_Footer is indexed by column position, so it needs a slot for every column this
    ''' method adds.
    ''' </summary>
    Public Sub loadPurchaseOneItemAllParties(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the party being processed. It is used only to drive the progress
        ' bar.
        Dim recordcount As Long

        ' When the refresh box is ticked and a load has already happened (ReportReload True), the
        ' call does no work: it sets both AppGlobals flags, hides the progress bar and returns,
        ' leaving the existing list untouched. Otherwise ReportReload is set True, so the next
        ' call made with the box ticked takes this early exit.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages, such as repainting the hidden
            ' progress bar, before control returns.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "One Item - All Parties Purchase Analysis"

        ' Items and columns are both cleared because every column is re-added below from the
        ' current filters. Columns left over from an earlier layout would shift the positions that
        ' RowString and the footer totals rely on.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Header and footer labels and the totals array go to BlankReportHeaderNFooter before any
        ' heading text is set and before any total is added. The texts written below therefore
        ' come after whatever that call leaves in place.
        BlankReportHeaderNFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header2.Text = "Item Name  : " & ReportFilters(0)
        ' The Material Center line appears only when filter 1 is "Y". The same flag later adds a
        ' mastercode2 condition to every sub-query and to the outer WHERE.
        If ReportFilters(1) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
        ' Companies of type Company_Financial get their range through FormatDate. All others get a
        ' fixed dd-MM-yyyy rendering of both dates.
        If AppGlobals.Comp_CompanyDateType = Company_Financial Then
            Lbl_Header3.Text = "From : " & FormatDate(CDate(ReportFilters(3))) & " To : " & FormatDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' With the address shown, the first cell holds "name;address" and the column is narrower
        ' (240 against 330).
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If
        Dim gstorpan As String = ""
        ' Only the heading changes between PAN No., GST No. and GSTIN. In both row branches the
        ' cell value is always the gstin field, which the party query selects from t10.
        If ReportFilters(8) = "Y" Then
            If AppGlobals.Comp_CompanyDateType = Company_Financial Then
                MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Left)
                gstorpan = " T12 "
            Else
                If AppGlobals.Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    gstorpan = " T10 "
                Else
                    MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
                    gstorpan = " T15 "
                End If
            End If
        End If
        ' The quantity columns depend on the mode in ReportFilters(5), and this order is the order
        ' in which the row code fills RowString. For example, "Purchase And Purchase Return" adds
        ' three columns (purchase, return, nett), while the other recognised modes add one each. A
        ' mode string matching none of the four adds no quantity column.
        If ReportFilters(5) = "Nett Purchase" Then
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase Only" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' Every amount block ends with an Avg Price column. That column is filled below as amount
        ' divided by quantity, or 0 when the quantity is 0.
        If ReportFilters(14) = "Y" Then
            If ReportFilters(5) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If
        ' The GST or VAT wording follows Comp_GSTType only. Any mode other than the two
        ' single-direction modes, including "Nett Purchase", gets both a purchase and a return tax
        ' column, and the row code mirrors this exact split.
        If ReportFilters(10) = "Y" Then
            If AppGlobals.Comp_GSTType <> "VAT" Then
                If ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            Else
                If ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            End If
        End If
        ' The voucher-count columns follow the same three-way split as the tax columns, at width
        ' 60. They are always the last columns added.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            End If
        End If

        ' The column layout is final at this point, and ResizeListView and SortOnIntegerLV are
        ' applied to it before any row exists.
        ResizeListView(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        SortOnIntegerLV("PurchaseOneItemAllParties", MastList)

        ' Fourteen slots cover the widest layout: 1 name, 1 GST/PAN, 3 quantities, 4 amounts with
        ' average, 2 tax and 2 voucher counts make 13.
        Dim RowString(0 To 13) As String
        Dim ILine As ListViewItem
        Dim SqlStr As String
        ' Every exit after this point, whether the abort return inside the loop or the normal end,
        ' calls EndUpdate to pair with it.
        MastList.BeginUpdate()

        ' The party list is each distinct v1 in tran1 that has vchtype 2 or 10, with a display
        ' name from the master1 column chosen by MasterColumnName(ReportFilters(6)), T2 to T5
        ' joined with spaces, and t10, sorted by name. No item or date condition is applied here,
        ' so the loop visits parties that may have no movement of the chosen item in the range.
        SqlStr = "select v1,pname,adress,gstin from (select v1,(select " & MasterColumnName(ReportFilters(6)) & " from master1 where code=tran1.v1) as pname,"
        ' For AcMod "Acc_Model" the address is joined with the & string operator. Every other
        ' setting uses a CONCAT function, so the expression matches the SQL dialect each setting
        ' targets.
        If AcMod = "Acc_Model" Then
            SqlStr = SqlStr & "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code=tran1.v1) as adress,"
        Else
            SqlStr = SqlStr & "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code=tran1.v1) as adress,"
        End If
        SqlStr = SqlStr & "(select t10 from master1 where code=tran1.v1) as gstin"
        SqlStr = SqlStr & " from tran1 where vchtype in (2,10) group by v1) as v order by pname"

        Dim RS As ADODB.Recordset = New ADODB.Recordset

        ' The recordset comes from QueryExecutor with argument 1. Its RecordCount is read on every
        ' pass to scale the progress bar.
        RS = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

        ' These per-party figures are filled from the aliases of the per-party query: salevch,
        ' saleqty, saleamt and salegstamt come from vchtype 2 conditions, and the srtn ones come
        ' from vchtype 10.
        Dim ItemSalevch As Double = 0
        Dim ItemSrtnvch As Double = 0
        Dim ItemSaleQty As Double = 0
        Dim ItemSrtnQty As Double = 0
        Dim ItemNettSaleQty As Double = 0
        Dim ItemSaleAmt As Double = 0
        Dim ItemSrtnAmt As Double = 0
        Dim ItemNettSaleAmt As Double = 0
        Dim SaleGSTamt As Double = 0
        Dim srtnGSTamt As Double = 0
        Dim RSCnt As Integer = 0

        ' Starts at 1 so that the first party already moves the bar. With 4 parties the bar shows
        ' 25, 50, 75 and 100.
        recordcount = 1
        While RS.EOF = False

            ' The abort flag is checked once per party, before its query runs. Rows already added
            ' stay in the list, and EndUpdate is still called.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Example: the 3rd of 8 parties gives 3 / 8 * 100 = 37.5, which is assigned to the
            ' integer Value property.
            PrgressBar.Value = (recordcount / RS.RecordCount) * 100
            recordcount += 1

            ' These values are reset for every party because the per-party query can return no
            ' row. Without the reset, that party would show the previous party's figures.
            ItemSalevch = 0
            ItemSrtnvch = 0
            ItemSaleQty = 0
            ItemSrtnQty = 0
            ItemNettSaleQty = 0
            ItemSaleAmt = 0
            ItemSrtnAmt = 0
            ItemNettSaleAmt = 0
            SaleGSTamt = 0
            srtnGSTamt = 0
            RSCnt = 0

            SqlStr = ""
            ' A single query per party returns every figure as a scalar sub-query. Each sub-query
            ' is limited to the item codes from MasterName2Code(ReportFilters(0), 6, 0) and to
            ' vouchers of this party in tran1 dated inside the inclusive range from
            ' ReportFilters(3) to ReportFilters(4).
            SqlStr = "select DISTINCT mastercode1 "
            ' The count takes distinct vchcode values from tran2 before counting, so a voucher
            ' with several lines of the item counts once. For example, two lines in one voucher
            ' plus one line in another give 2.
            SqlStr = SqlStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (2) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " ) "
            ' With the filter on, the mastercode2 condition is added to the inner tran2 rows
            ' before the derived table is closed. With "N" the derived table and the count are
            ' closed directly.
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as m ) as salevch"
            End If

            ' This is the same distinct-voucher count, restricted to vchtype 10 on both tran2 and
            ' tran1.
            SqlStr = SqlStr & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (10)  "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " ) "

            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as v ) as srtnvch"
            End If

            ' This sums v145 over trantype 1 lines of the item in this party's vchtype 2 vouchers.
            ' A sum over no rows comes back as NULL and is skipped when read.
            SqlStr = SqlStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (2)  "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as saleqty"
            End If

            ' The same v145 sum is taken over vchtype 10 vouchers.
            SqlStr = SqlStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (10) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " ) "

            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as srtnqty"
            End If

            ' The nett quantity is one sum over vouchers of both types. There is no vchtype
            ' condition on tran2 here, only the tran1 condition, so lines of both types add
            ' together with whatever signs v145 carries.
            SqlStr = SqlStr & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (2,10) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as nettsaleqty"
            End If

            ' Amounts sum v3 in the same three forms as the quantities: vchtype 2, vchtype 10, and
            ' both together as nettsaleamt.
            SqlStr = SqlStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (2) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as saleamt"
            End If

            SqlStr = SqlStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (10) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as srtnamt"
            End If

            SqlStr = SqlStr & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (2,10) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as nettsaleamt"
            End If

            ' Tax comes from gstsummary, matched by itemcode, and sums igstamt, cgstamt and
            ' sgstamt. The mastercode2 condition is appended to this table as well when filter 1
            ' is "Y".
            SqlStr = SqlStr & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (2) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as salegstamt"
            End If

            SqlStr = SqlStr & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & RS.Fields("v1").Value & ") and  vchtype in (10) "
            SqlStr = SqlStr & " and dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            SqlStr = SqlStr & " )"
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(1) = "N" Then
                SqlStr = SqlStr & ") as srtngstamt"
            End If



            ' The outer FROM only decides how many rows come back. Its rows are tran2 lines of the
            ' item in the range for any party, reduced to one row per distinct mastercode1. If the
            ' item has no such line at all, RS1 is empty and this party keeps the zeros set above.
            SqlStr = SqlStr & " FROM tran2 as t  WHERE t.mastercode1 in (" & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ") and t.trantype=1 and t.vchtype in (2,10)  "
            SqlStr = SqlStr & " and t.dated >= " & GetSQLDateString(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & GetSQLDateString(CDate(ReportFilters(4)), 0, False)
            ' The outer WHERE uses the Material Center condition only when filter 1 is "Y". The
            ' filter name is looked up again with MasterName2Code(ReportFilters(2), 11, 0), as it
            ' is in each sub-query.
            If ReportFilters(1) = "Y" Then
                SqlStr = SqlStr & " and t.mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(2), 11, 0) & ")"
            End If

            Dim RS1 As ADODB.Recordset = New ADODB.Recordset

            ' A new recordset is taken for every party. RS and RS1 are separate, so the outer
            ' party cursor is not disturbed.
            RS1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            ' None of the sub-queries refer to the outer row t, so every row of RS1 carries the
            ' same values. Reading the row again overwrites each figure with identical numbers.
            While RS1.EOF = False
                If Not IsDBNull(RS1.Fields("salevch").Value) Then ItemSalevch = RS1.Fields("salevch").Value
                If Not IsDBNull(RS1.Fields("srtnvch").Value) Then ItemSrtnvch = RS1.Fields("srtnvch").Value
                ' Quantities are stored as absolute values. For example, a saleqty sum of -12
                ' becomes 12, and 12 stays 12.
                If Not IsDBNull(RS1.Fields("saleqty").Value) Then
                    If RS1.Fields("saleqty").Value < 0 Then
                        ItemSaleQty = RS1.Fields("saleqty").Value * -1
                    Else
                        ItemSaleQty = RS1.Fields("saleqty").Value
                    End If
                End If
                If Not IsDBNull(RS1.Fields("srtnqty").Value) Then
                    If RS1.Fields("srtnqty").Value < 0 Then
                        ItemSrtnQty = RS1.Fields("srtnqty").Value * -1
                    Else
                        ItemSrtnQty = RS1.Fields("srtnqty").Value
                    End If
                End If
                ' The nett sum is made positive after adding both types together. Sums of 30 and
                ' -5 give 25, and a combined sum of -25 also shows as 25.
                If Not IsDBNull(RS1.Fields("nettsaleqty").Value) Then
                    If RS1.Fields("nettsaleqty").Value < 0 Then
                        ItemNettSaleQty = RS1.Fields("nettsaleqty").Value * -1
                    Else
                        ItemNettSaleQty = RS1.Fields("nettsaleqty").Value
                    End If
                End If

                ' Amounts and tax keep the sign of their sums. Only the quantities are made
                ' positive.
                If Not IsDBNull(RS1.Fields("saleamt").Value) Then ItemSaleAmt = RS1.Fields("saleamt").Value
                If Not IsDBNull(RS1.Fields("srtnamt").Value) Then ItemSrtnAmt = RS1.Fields("srtnamt").Value
                If Not IsDBNull(RS1.Fields("nettsaleamt").Value) Then ItemNettSaleAmt = RS1.Fields("nettsaleamt").Value

                If Not IsDBNull(RS1.Fields("salegstamt").Value) Then SaleGSTamt = RS1.Fields("salegstamt").Value
                If Not IsDBNull(RS1.Fields("srtngstamt").Value) Then srtnGSTamt = RS1.Fields("srtngstamt").Value

                RS1.MoveNext()
            End While

            ' RowString is reused for every party. Clearing all 14 slots stops values from the
            ' previous row from staying in slots that this row does not reach.
            RowString(0) = ""
            RowString(1) = ""
            RowString(2) = ""
            RowString(3) = ""
            RowString(4) = ""
            RowString(5) = ""
            RowString(6) = ""
            RowString(7) = ""
            RowString(8) = ""
            RowString(9) = ""
            RowString(10) = ""
            RowString(11) = ""
            RowString(12) = ""
            RowString(13) = ""
            ' With ReportFilters(9) = "Y" every party from the outer list gets a row, even one
            ' whose figures are all 0. The Else branch adds a row only when the relevant quantity
            ' is not zero.
            If ReportFilters(9) = "Y" Then

                If ReportFilters(7) = "Y" Then
                    ' The address is joined to the name with ";" in a single cell, which matches
                    ' the "Party Name & Address" heading.
                    RowString(RSCnt) = RS.Fields("pname").Value & ";" & RS.Fields("adress").Value
                    RSCnt = RSCnt + 1
                Else
                    RowString(RSCnt) = RS.Fields("pname").Value
                    RSCnt = RSCnt + 1
                End If

                If ReportFilters(8) = "Y" Then
                    ' This cell is filled only when filter 8 added the GST/PAN column, which keeps
                    ' the later values aligned with their headings.
                    RowString(RSCnt) = RS.Fields("gstin").Value
                    RSCnt = RSCnt + 1
                End If

                If ReportFilters(5) = "Nett Purchase" Then
                    ' In this branch quantities use InventorySettings.QtyDecimal. Amounts and averages
                    ' use QtyDecimal in the two net modes and CurrSetting.CurrencyDecimalPlace in
                    ' the two single-direction modes. Tax and voucher counts use 2 decimals. The
                    ' other branch uses 2 decimals throughout.
                    RowString(RSCnt) = GetStringValue(ItemNettSaleQty, InventorySettings.QtyDecimal)
                    ' Each footer slot holds a running total as text. A blank slot is first set to
                    ' 0, then the cell value is added and the sum is stored back through
                    ' GetStringValue. For example, quantities 12 and 8 from two parties leave the
                    ' slot at the text for 20, which CDbl must read back on the next pass.
                    If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                    Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleQty, InventorySettings.QtyDecimal)
                    RSCnt = RSCnt + 1
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    RowString(RSCnt) = GetStringValue(ItemSaleQty, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                    Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleQty, InventorySettings.QtyDecimal)
                    RSCnt = RSCnt + 1

                    RowString(RSCnt) = GetStringValue(ItemSrtnQty, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                    Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnQty, InventorySettings.QtyDecimal)
                    RSCnt = RSCnt + 1

                    RowString(RSCnt) = GetStringValue(ItemNettSaleQty, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                    Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleQty, InventorySettings.QtyDecimal)
                    RSCnt = RSCnt + 1
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    RowString(RSCnt) = GetStringValue(ItemSaleQty, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                    Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleQty, InventorySettings.QtyDecimal)
                    RSCnt = RSCnt + 1
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    RowString(RSCnt) = GetStringValue(ItemSrtnQty, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                    Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnQty, InventorySettings.QtyDecimal)
                    RSCnt = RSCnt + 1
                End If

                ' The amount cells follow the same order as the amount headings: the amounts
                ' first, then the average.
                If ReportFilters(14) = "Y" Then
                    If ReportFilters(5) = "Nett Purchase" Then
                        RowString(RSCnt) = GetStringValue(ItemNettSaleAmt, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleAmt, InventorySettings.QtyDecimal)
                        RSCnt = RSCnt + 1
                        ' The average is amount divided by quantity, with 0 used when the quantity
                        ' is 0 so the division is never by zero. The footer adds the per-party
                        ' averages together. Parties at 1000/10 and 300/3 each show 100, and the
                        ' footer shows 200.
                        If ItemNettSaleQty <> 0 Then
                            RowString(RSCnt) = GetStringValue(ItemNettSaleAmt / ItemNettSaleQty, InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemNettSaleAmt / ItemNettSaleQty), InventorySettings.QtyDecimal)
                            RSCnt = RSCnt + 1
                        Else
                            RowString(RSCnt) = GetStringValue(0, InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, InventorySettings.QtyDecimal)
                            RSCnt = RSCnt + 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        RowString(RSCnt) = GetStringValue(ItemSaleAmt, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleAmt, InventorySettings.QtyDecimal)
                        RSCnt = RSCnt + 1

                        RowString(RSCnt) = GetStringValue(ItemSrtnAmt, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnAmt, InventorySettings.QtyDecimal)
                        RSCnt = RSCnt + 1

                        RowString(RSCnt) = GetStringValue(ItemNettSaleAmt, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleAmt, InventorySettings.QtyDecimal)
                        RSCnt = RSCnt + 1

                        If ItemNettSaleQty <> 0 Then
                            RowString(RSCnt) = GetStringValue(ItemNettSaleAmt / ItemNettSaleQty, InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemNettSaleAmt / ItemNettSaleQty), InventorySettings.QtyDecimal)
                            RSCnt = RSCnt + 1
                        Else
                            RowString(RSCnt) = GetStringValue(0, InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, InventorySettings.QtyDecimal)
                            RSCnt = RSCnt + 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        ' The single-direction modes divide the purchase-only or return-only
                        ' amount by the matching quantity, using the currency decimal setting for
                        ' both the cell and the footer.
                        RowString(RSCnt) = GetStringValue(ItemSaleAmt, CurrSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleAmt, CurrSetting.CurrencyDecimalPlace)
                        RSCnt = RSCnt + 1
                        If ItemSaleQty <> 0 Then
                            RowString(RSCnt) = GetStringValue(ItemSaleAmt / ItemSaleQty, CurrSetting.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemSaleAmt / ItemSaleQty), CurrSetting.CurrencyDecimalPlace)
                            RSCnt = RSCnt + 1
                        Else
                            RowString(RSCnt) = GetStringValue(0, CurrSetting.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, CurrSetting.CurrencyDecimalPlace)
                            RSCnt = RSCnt + 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        RowString(RSCnt) = GetStringValue(ItemSrtnAmt, CurrSetting.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnAmt, CurrSetting.CurrencyDecimalPlace)
                        RSCnt = RSCnt + 1
                        If ItemSrtnQty <> 0 Then
                            RowString(RSCnt) = GetStringValue(ItemSrtnAmt / ItemSrtnQty, CurrSetting.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemSrtnAmt / ItemSrtnQty), CurrSetting.CurrencyDecimalPlace)
                            RSCnt = RSCnt + 1
                        Else
                            RowString(RSCnt) = GetStringValue(0, CurrSetting.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, CurrSetting.CurrencyDecimalPlace)
                            RSCnt = RSCnt + 1
                        End If
                    End If
                End If

                ' The tax cells follow the same mode split as the tax headings: one column for
                ' each single-direction mode, and purchase then return for every other mode.
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(5) = "Purchase Only" Then
                        RowString(RSCnt) = GetStringValue(SaleGSTamt, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + SaleGSTamt, 2)
                        RSCnt = RSCnt + 1
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        RowString(RSCnt) = GetStringValue(srtnGSTamt, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + srtnGSTamt, 2)
                        RSCnt = RSCnt + 1
                    Else
                        RowString(RSCnt) = GetStringValue(SaleGSTamt, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + SaleGSTamt, 2)
                        RSCnt = RSCnt + 1
                        RowString(RSCnt) = GetStringValue(srtnGSTamt, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + srtnGSTamt, 2)
                        RSCnt = RSCnt + 1
                    End If
                End If
                ' The voucher counts fill the last columns, so the index is not advanced after the
                ' final count in each sub-branch. The counts are formatted with two decimals like
                ' the tax values.
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(5) = "Purchase Only" Then
                        RowString(RSCnt) = GetStringValue(ItemSalevch, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSalevch, 2)
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        RowString(RSCnt) = GetStringValue(ItemSrtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnvch, 2)
                    Else
                        RowString(RSCnt) = GetStringValue(ItemSalevch, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSalevch, 2)
                        RSCnt = RSCnt + 1
                        RowString(RSCnt) = GetStringValue(ItemSrtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnvch, 2)
                    End If
                End If
                ' AddLVColumn receives the filled RowString and the party's v1 code before the
                ' ListViewItem is built from the same array.
                AddLVColumn(MastList, RowString, 0, 1, 1, 1, RS.Fields("v1").Value)
                ILine = New ListViewItem(RowString)
                ' The tag is a ";"-separated record that starts with "OnClickPurchaseAnalysis",
                ' followed by the party name and filters 0 to 5, 10, 12, 13 and 14 in that fixed
                ' order. Anything that splits the tag depends on this order, so a new field should
                ' go at the end.
                ILine.Tag = "OnClickPurchaseAnalysis;" & RS.Fields("pname").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";"
                MastList.Items.Add(ILine)
            Else
                ' showdata is declared String but receives a Boolean. Under Option Strict Off it
                ' holds "True" or "False" and is converted back to a Boolean by the If below.
                Dim showdata As String
                If ReportFilters(5) = "Purchase Only" Then
                    ' Visibility uses quantities only. A party with an amount or tax but zero
                    ' quantity in the chosen direction is left out.
                    showdata = ItemSaleQty <> 0
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    showdata = ItemSrtnQty <> 0
                Else
                    ' Both net modes test the separate purchase and return quantities rather than
                    ' the nett one. A party whose two sides are non-zero still appears even if its
                    ' nett quantity is 0.
                    showdata = ItemSaleQty <> 0 Or ItemSrtnQty <> 0
                End If

                ' The cells below repeat the first branch in the same column order, so RowString
                ' and the footer indexes line up with the headings whichever branch runs.
                If showdata Then
                    If ReportFilters(7) = "Y" Then
                        RowString(RSCnt) = RS.Fields("pname").Value & ";" & RS.Fields("adress").Value
                        RSCnt = RSCnt + 1
                    Else
                        RowString(RSCnt) = RS.Fields("pname").Value
                        RSCnt = RSCnt + 1
                    End If

                    If ReportFilters(8) = "Y" Then
                        RowString(RSCnt) = RS.Fields("gstin").Value
                        RSCnt = RSCnt + 1
                    End If

                    ' As noted above, this branch formats every quantity with 2 decimals. The
                    ' footer totals for these columns are also re-stored at 2 decimals after each
                    ' addition.
                    If ReportFilters(5) = "Nett Purchase" Then
                        RowString(RSCnt) = GetStringValue(ItemNettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleQty, 2)
                        RSCnt = RSCnt + 1
                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        RowString(RSCnt) = GetStringValue(ItemSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleQty, 2)
                        RSCnt = RSCnt + 1

                        RowString(RSCnt) = GetStringValue(ItemSrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnQty, 2)
                        RSCnt = RSCnt + 1

                        RowString(RSCnt) = GetStringValue(ItemNettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleQty, 2)
                        RSCnt = RSCnt + 1
                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        RowString(RSCnt) = GetStringValue(ItemSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleQty, 2)
                        RSCnt = RSCnt + 1
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        RowString(RSCnt) = GetStringValue(ItemSrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                        Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnQty, 2)
                        RSCnt = RSCnt + 1
                    End If

                    ' The amounts and average use the same zero-quantity guard as the first
                    ' branch. A party with no quantity shows 0 as its average and adds 0 to the
                    ' footer.
                    If ReportFilters(14) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            RowString(RSCnt) = GetStringValue(ItemNettSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleAmt, 2)
                            RSCnt = RSCnt + 1
                            If ItemNettSaleQty <> 0 Then
                                RowString(RSCnt) = GetStringValue(ItemNettSaleAmt / ItemNettSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemNettSaleAmt / ItemNettSaleQty), 2)
                                RSCnt = RSCnt + 1
                            Else
                                RowString(RSCnt) = GetStringValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, 2)
                                RSCnt = RSCnt + 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            RowString(RSCnt) = GetStringValue(ItemSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleAmt, 2)
                            RSCnt = RSCnt + 1

                            RowString(RSCnt) = GetStringValue(ItemSrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnAmt, 2)
                            RSCnt = RSCnt + 1

                            RowString(RSCnt) = GetStringValue(ItemNettSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemNettSaleAmt, 2)
                            RSCnt = RSCnt + 1

                            If ItemNettSaleQty <> 0 Then
                                RowString(RSCnt) = GetStringValue(ItemNettSaleAmt / ItemNettSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemNettSaleAmt / ItemNettSaleQty), 2)
                                RSCnt = RSCnt + 1
                            Else
                                RowString(RSCnt) = GetStringValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, 2)
                                RSCnt = RSCnt + 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            RowString(RSCnt) = GetStringValue(ItemSaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSaleAmt, 2)
                            RSCnt = RSCnt + 1
                            If ItemSaleQty <> 0 Then
                                RowString(RSCnt) = GetStringValue(ItemSaleAmt / ItemSaleQty, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemSaleAmt / ItemSaleQty), 2)
                                RSCnt = RSCnt + 1
                            Else
                                RowString(RSCnt) = GetStringValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, 2)
                                RSCnt = RSCnt + 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            RowString(RSCnt) = GetStringValue(ItemSrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnAmt, 2)
                            RSCnt = RSCnt + 1
                            If ItemSrtnQty <> 0 Then
                                RowString(RSCnt) = GetStringValue(ItemSrtnAmt / ItemSrtnQty, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + (ItemSrtnAmt / ItemSrtnQty), 2)
                                RSCnt = RSCnt + 1
                            Else
                                RowString(RSCnt) = GetStringValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                                Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + 0, 2)
                                RSCnt = RSCnt + 1
                            End If
                        End If
                    End If

                    ' The tax columns mirror the header split: one column for each
                    ' single-direction mode, and purchase then return otherwise.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Purchase Only" Then
                            RowString(RSCnt) = GetStringValue(SaleGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + SaleGSTamt, 2)
                            RSCnt = RSCnt + 1
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            RowString(RSCnt) = GetStringValue(srtnGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + srtnGSTamt, 2)
                            RSCnt = RSCnt + 1
                        Else
                            RowString(RSCnt) = GetStringValue(SaleGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + SaleGSTamt, 2)
                            RSCnt = RSCnt + 1
                            RowString(RSCnt) = GetStringValue(srtnGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + srtnGSTamt, 2)
                            RSCnt = RSCnt + 1
                        End If
                    End If
                    ' The voucher counts close the row, and as in the first branch the index is
                    ' not advanced after the last count.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(5) = "Purchase Only" Then
                            RowString(RSCnt) = GetStringValue(ItemSalevch, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSalevch, 2)
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            RowString(RSCnt) = GetStringValue(ItemSrtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnvch, 2)
                        Else
                            RowString(RSCnt) = GetStringValue(ItemSalevch, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSalevch, 2)
                            RSCnt = RSCnt + 1
                            RowString(RSCnt) = GetStringValue(ItemSrtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(RSCnt))) = 0 Then Throw_Total_Footer(RSCnt) = 0
                            Throw_Total_Footer(RSCnt) = GetStringValue(CDbl(Throw_Total_Footer(RSCnt)) + ItemSrtnvch, 2)
                        End If
                    End If
                    ' Only parties that passed the quantity test reach this point. Hidden parties
                    ' add nothing to the footer totals, because every addition happens inside this
                    ' block.
                    AddLVColumn(MastList, RowString, 0, 1, 1, 1, RS.Fields("v1").Value)
                    ILine = New ListViewItem(RowString)
                    ILine.Tag = "OnClickPurchaseAnalysis;" & RS.Fields("pname").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";"
                    MastList.Items.Add(ILine)
                End If
            End If
            ' The party cursor advances only after its row, or the decision to skip it, is
            ' complete, so each party is processed once.
            RS.MoveNext()
        End While
        ' EndUpdate lets the list repaint once with all the rows, after the BeginUpdate issued
        ' before the party query.
        MastList.EndUpdate()

        ' Both AppGlobals flags are set True at the end, as in the early-reload exit. With
        ' reportAbort left True, a later loop that runs without resetting it stops at its first
        ' party.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The progress bar is hidden and DoEvents lets the form repaint before the method returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
