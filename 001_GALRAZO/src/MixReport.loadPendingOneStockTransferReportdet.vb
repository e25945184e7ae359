' Builds a stock transfer pendency grid for one item. It clears the passed ListView and adds
' columns that depend on the unit mode in the filter list. It then builds one SQL statement of
' four UNION ALL blocks over vchitemref, runs it through AppGlobals.RunSqlQueryReturn and turns
' each record into a row. Issue records (method 1) fill a Generated or Consumed cell according to
' v6, and method 2 records fill the negated receipt and the pending quantity. One running column
' counter indexes the headers, the cells and Throw_Total_Footer alike, so all three must keep the
' same order.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Management

Partial Public Class MixReport
    ''' <summary>
    ''' Reads ReportFilters by position: 0 is the item name, 1 and 8 feed the v4 and v5 filters, 2
    ''' and 3 are the date range, 4 names the master1 column used for party and item names, 5 is the
    ''' unit mode, 6 picks the date basis, 7 is the voucher number used to select references, and 9
    ''' switches the tracking column. Throw_Total_Footer must have a slot for every column index
    ''' written. ReportReload is ByRef, so the caller sees it turn True after a full load.
    ''' </summary>
    Public Sub loadPendingOneStockTransferReportdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
    ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
    ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
    ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of records read so far. It is the numerator of the progress percentage,
        ' so it is advanced before the cells of a record are built.
        Dim tmpcntrecdNO As Integer

        ' With the refresh box checked and a load already done, nothing is rebuilt or queried. The
        ' abort flag is raised and the progress bar hidden, and control then falls to the shared
        ' ending after the End If, which sets the list view options again. Only a first call, or a
        ' call with the box cleared, reaches the Else branch that runs the query.
        If RefreshReport.Checked And ReportReload = True Then
            ' These two global flags get the same values as at the common ending, so the short
            ' path leaves the globals as a finished load would.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before any work so that the next call made with RefreshReport checked takes the
            ' short path above instead of running the query again. The caller must reset it to
            ' force a rebuild while the box is checked.
            ReportReload = True
            ' The title is fixed. The filter values go into the header labels further down, after
            ' the columns are built.
            LableHading.Text = "Stock Transfer Pendency Details"
            ' Both the items and the columns are cleared because the column set depends on the
            ' filters and can differ between calls. Cells are placed purely by position, so any
            ' leftover column would shift every later cell of a row under the wrong heading.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Receives every header and footer label together with the footer total array. It runs
            ' before any cell value is added to Throw_Total_Footer and before Lbl_Header2 and
            ' Lbl_Header4 get their texts below.
            Call SetReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call SetReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The leading columns are date, ref no, an optional tracking no, W.O. no and voucher
            ' type. Their count is four, or five with tracking, and that is the index where the
            ' first unit group starts. The row loop writes its cells in the same order with the
            ' same optional tracking cell, so the two parts must change together.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The tracking column appears only when filter 9 is exactly "Y". The row loop applies
            ' the same test, so both sides agree whether cell 2 holds the tracking number or the
            ' W.O. number. Any other value, including lower-case "y", hides it.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            ' Each unit group is five columns: the unit name, then Generated, Consumed, Adj. and
            ' Pending quantities. Mode "All" always shows the main, alternate and sub groups,
            ' giving 15 quantity-related columns after the leading ones. That is 20 columns in all
            ' with tracking, or 19 without, well inside the 41-slot row buffer.
            If ReportFilters(5) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            Else
                ' Mode "Both" depends on two inventory settings tested one after the other.
                ' AltUnit adds a main and an alternate group, and SubUnit adds a main and a sub
                ' group. With both on, the main group appears twice (20 unit columns). With
                ' neither on, only the leading columns exist. The row loop repeats these two tests
                ' in the same order.
                If ReportFilters(5) = "Both" Then
                    ' The groups added under AltUnit are the same main then alternate pair that
                    ' mode "All" starts with. Only the sub group is left out here.
                    If InventorySettings.AltUnit = True Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If
                    ' This block runs independently of the AltUnit test above. When both settings
                    ' are on, it appends its own main group after the alternate one rather than
                    ' sharing the first main group.
                    If InventorySettings.SubUnit = True Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' Any mode value other than "All" or "Both" gets a single five-column group
                    ' under a plain "Unit" heading. The SQL below fills that group for "Main",
                    ' "Alternate" and "Sub", taking mainqty, altqty or subqty.
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Colouring is applied once the final column set exists. It is keyed by this report's
            ' name, so other reports can pass their own key to the same helper.
            Call SetListViewColor("PendingOneStockTransferReportdet", MastList)
            ' These header texts show the raw filter strings for the date range and item name, not
            ' the CDate-parsed values used in the SQL, so they appear exactly as the caller passed
            ' them.
            Lbl_Header2.Text = "From : " & ReportFilters(2) & ", To : " & ReportFilters(3)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
            Dim tmpdatestr1, tmpdatestr2, Frdatestr1, Frdatestr2 As String
            ' Filter 6 picks the date column for the range: "Due" filters on duedate and any other
            ' value filters on dated. Two forms of the condition are built. tmpdatestr1 uses the
            ' ip alias inside the correlated sums, and Frdatestr1 has no alias for the outer
            ' vchitemref. Both also require t3='1', so rows without that value are left out of the
            ' listed rows and of every sum.
            If ReportFilters(6) = "Due" Then
                ' CDate parses filters 2 and 3 under the current culture and throws if either is
                ' not a date. funcDateString turns each date into SQL text. The range is inclusive
                ' at both ends because it uses >= and <=.
                tmpdatestr1 = " and ip.t3='1' and ip.duedate>=" & funcDateString(CDate(ReportFilters(2)), 0, False) & " and ip.duedate<=" & funcDateString(CDate(ReportFilters(3)), 0, False) & ""
                ' The outer form must match the inner one condition for condition. Otherwise a row
                ' could be listed while its own sums ignore it, or the reverse.
                Frdatestr1 = " and t3='1' and duedate>=" & funcDateString(CDate(ReportFilters(2)), 0, False) & " and duedate<=" & funcDateString(CDate(ReportFilters(3)), 0, False) & ""
            Else
                tmpdatestr1 = " and ip.t3='1' and ip.dated>=" & funcDateString(CDate(ReportFilters(2)), 0, False) & " and ip.dated<=" & funcDateString(CDate(ReportFilters(3)), 0, False) & ""
                Frdatestr1 = " and t3='1' and dated>=" & funcDateString(CDate(ReportFilters(2)), 0, False) & " and dated<=" & funcDateString(CDate(ReportFilters(3)), 0, False) & ""
            End If
            ' A row buffer of 41 slots, one array reused for every record. Cells are written from
            ' slot 0 upward in column order. At most 20 are used by the widest layout, which
            ' leaves room for every mode.
            Dim tmpMydata(40) As String


            ' DblQty holds the issue quantity of the current record with NULL turned into 0. Only
            ' the single-unit path reads it back.
            Dim DblQty As Double
            Dim ColCnt As Integer
            Dim TmpListItm As ListViewItem
            Dim tmpcode1 As Long = -1
            Dim TmpCmd1 As String
            ' The master1 column used for names comes from filter 4. It is wrapped in square
            ' brackets with every ] doubled, so a value such as Print]Name becomes [Print]]Name]
            ' and stays one quoted identifier in both the party and item lookups.
            Dim NameField As String = "[" & Replace(CStr(ReportFilters(4)), "]", "]]") & "]"
            ' Filters 1 and 8 pass through CLng and back to text, so only an integer reaches the
            ' SQL. A value of "3.6" becomes "4", and non-numeric text throws here, before any
            ' query is built or run.
            Dim FilterV4 As String = CStr(CLng(ReportFilters(1)))
            Dim FilterV5 As String = CStr(CLng(ReportFilters(8)))
            ' This is the first of four SELECT blocks joined by UNION ALL. Each block lists the
            ' same leading columns, then a quantity set that depends on the mode, then four amount
            ' columns. Every block therefore yields the same number and order of columns, as UNION
            ' ALL requires. series comes from tran1 by vchcode, and pname and Iname come from
            ' master1 by mccode and itemcode.
            TmpCmd1 = "select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameField & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameField & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' Block one covers issue rows (method 1) with v6=1. Each quantity sum is a correlated
            ' subquery tied to the outer row's item, voucher, reference, v4 and v5, and also
            ' limited by tmpdatestr1, rectype 41 and the same v6.
            If ReportFilters(5) = "All" Then
                ' The opening-type sum counts only rows with vchtype 0. Like every SUM here, it
                ' returns NULL rather than 0 when no row matches.
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1)as mopqty,"
                ' Issue quantity for this voucher: rows whose vchtype is not 0 and whose method is
                ' 1. The loop shows this value in the Generated or Consumed cell. When the voucher
                ' has no such rows the sum is NULL, and in modes "All" and "Both" the whole main
                ' group of that record is left blank.
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as mqty1,"

                ' In issue blocks the receipt and pending columns are literal zeros. They exist
                ' only to keep the column list aligned with the two receipt blocks further down.
                TmpCmd1 = TmpCmd1 & " 0 as recmqty1, 0 as mclqty,"
                ' Main unit name: the item's own master1 record (mastertype 6) holds a code in v1,
                ' and the name of the master1 record with that code is returned. The alternate
                ' unit uses v4 and the sub unit uses v8 of the same item record.
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                ' The alternate pair repeats the main pair with altqty in place of mainqty, under
                ' the same conditions. The a-prefixed aliases are what the loop reads for the
                ' alternate group.
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as aopqty,"
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as aqty1,"

                TmpCmd1 = TmpCmd1 & " 0 as recaqty1, 0 as aclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                ' The sub pair uses subqty with the same conditions again. So the three unit
                ' groups of one record differ only in the summed column and the unit lookup, never
                ' in which rows qualify.
                TmpCmd1 = TmpCmd1 & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as sopqty,"
                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as sqty1,"

                TmpCmd1 = TmpCmd1 & " 0 as recsqty1, 0 as sclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

            Else
                ' Mode "Both" appends the main and alternate set when AltUnit is on, and a main
                ' and sub set when SubUnit is on. This follows the header layout built earlier,
                ' and the loop reads the same aliases.
                If ReportFilters(5) = "Both" Then

                    If InventorySettings.AltUnit = True Then

                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1)as mopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as mqty1,"

                        TmpCmd1 = TmpCmd1 & " 0 as recmqty1, 0 as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as aopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as aqty1,"

                        TmpCmd1 = TmpCmd1 & " 0 as recaqty1, 0 as aclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                    End If
                    If InventorySettings.SubUnit = True Then

                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1)as mopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as mqty1,"

                        TmpCmd1 = TmpCmd1 & " 0 as recmqty1, 0 as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as sopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as sqty1,"

                        TmpCmd1 = TmpCmd1 & " 0 as recsqty1, 0 as sclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                    End If

                Else
                    ' The single-unit modes use the plain aliases opqty, qty1, recqty1, clqty and
                    ' unit. The loop reads these names whenever the mode is neither "All" nor
                    ' "Both".
                    If ReportFilters(5) = "Main" Then
                        ' For "Main" the sums take mainqty, "Alternate" takes altqty and "Sub"
                        ' takes subqty. The unit name comes from v1, v4 or v8 of the item record.
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as opqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as qty1,"
                        TmpCmd1 = TmpCmd1 & " 0 as recqty1, 0 as clqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

                    Else
                        If ReportFilters(5) = "Alternate" Then

                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as opqty,"
                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as qty1,"

                            TmpCmd1 = TmpCmd1 & " 0 as recqty1, 0 as clqty,"
                            TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        Else
                            If ReportFilters(5) = "Sub" Then

                                TmpCmd1 = TmpCmd1 & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1)as opqty,"
                                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as qty1,"

                                TmpCmd1 = TmpCmd1 & " 0 as recqty1, 0 as clqty,"
                                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                            End If
                        End If
                    End If
                End If
            End If
            ' The amount sums follow the same correlation as the quantity sums and sit at the end
            ' of every block, after the mode-dependent part. Their leading comma belongs to this
            ' fixed tail, so the quantity part of each mode ends without one.
            TmpCmd1 = TmpCmd1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1 ) as opamt "
            ' The issue amount uses the vchtype<>0 and method=1 conditions of the issue quantity,
            ' so amt pairs with qty1 or mqty1 of the same record.
            TmpCmd1 = TmpCmd1 & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=1) as amt"
            TmpCmd1 = TmpCmd1 & ",0 as recamt"
            TmpCmd1 = TmpCmd1 & ",0 as clamt"
            ' Outer filter for block one: method 1, rectype 41, the date range, v6=1 and the
            ' integer v4 and v5 values. The refcode IN subquery keeps only references that also
            ' appear on a row whose vchno equals filter 7, with quotes doubled. Every movement
            ' under such a reference is listed, even when its own vchno differs.
            TmpCmd1 = TmpCmd1 & "  from vchitemref where method=1 and rectype in (" & 41 & ")" & Frdatestr1 & " and v6=1 and v4=" & FilterV4 & " and v5=" & FilterV5 & " and refcode in(select refcode from vchitemref as v where v.vchno=" & "'" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "'" & " and v.rectype in (" & 41 & ") and v.v6=1 and v.v4=" & FilterV4 & " and v.v5=" & FilterV5 & " )"
            ' Limits the rows to the single item named in filter 0, turned into a code by
            ' MasterName2Code. All four blocks repeat this limit.
            TmpCmd1 = TmpCmd1 & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' Grouping by every listed key column merges vchitemref rows that agree on all of them
            ' into one output row. The quantities are correlated subqueries rather than aggregates
            ' of the group, so they do not grow with the number of merged rows.
            TmpCmd1 = TmpCmd1 & " group by itemcode,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v"
            TmpCmd1 = TmpCmd1 & " union all "
            ' Block two repeats block one with v6=2 in every sum and in the outer filter. In the
            ' loop these records fill the Consumed cell instead of Generated.
            TmpCmd1 = TmpCmd1 & " select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameField & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameField & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' The mode branches here must match those of block one exactly. Any difference in
            ' alias names or column count would break the union.
            If ReportFilters(5) = "All" Then
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2)as mopqty,"
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as mqty1,"

                TmpCmd1 = TmpCmd1 & " 0 as recmqty1, 0 as mclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as aopqty,"
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as aqty1,"
                TmpCmd1 = TmpCmd1 & " 0 as recaqty1, 0 as aclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                TmpCmd1 = TmpCmd1 & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as sopqty,"
                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as sqty1,"
                TmpCmd1 = TmpCmd1 & " 0 as recsqty1, 0 as sclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

            Else
                If ReportFilters(5) = "Both" Then

                    If InventorySettings.AltUnit = True Then
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2)as mopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as mqty1,"

                        TmpCmd1 = TmpCmd1 & " 0 as recmqty1, 0 as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as aopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as aqty1,"
                        TmpCmd1 = TmpCmd1 & " 0 as recaqty1, 0 as aclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                    End If
                    If InventorySettings.SubUnit = True Then
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2)as mopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as mqty1,"

                        TmpCmd1 = TmpCmd1 & " 0 as recmqty1, 0 as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as sopqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as sqty1,"
                        TmpCmd1 = TmpCmd1 & " 0 as recsqty1, 0 as sclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                    End If

                Else
                    If ReportFilters(5) = "Main" Then
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as opqty,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as qty1,"
                        TmpCmd1 = TmpCmd1 & " 0 as recqty1, 0 as clqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Else
                        If ReportFilters(5) = "Alternate" Then

                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as opqty,"
                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as qty1,"

                            TmpCmd1 = TmpCmd1 & " 0 as recqty1, 0 as clqty,"
                            TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        Else
                            If ReportFilters(5) = "Sub" Then

                                TmpCmd1 = TmpCmd1 & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2)as opqty,"
                                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as qty1,"

                                TmpCmd1 = TmpCmd1 & " 0 as recqty1, 0 as clqty,"
                                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                            End If
                        End If
                    End If
                End If
            End If
            ' Issue amounts for v6=2, with the same tail layout as block one.
            TmpCmd1 = TmpCmd1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2 ) as opamt "
            TmpCmd1 = TmpCmd1 & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & tmpdatestr1 & " and ip.v6=2) as amt"
            TmpCmd1 = TmpCmd1 & ",0 as recamt,0 as clamt"
            ' Outer filter for block two. Its refcode subquery also requires v6=2, so a reference
            ' is kept here only if filter 7's voucher number appears among the v6=2 rows of that
            ' reference.
            TmpCmd1 = TmpCmd1 & "  from vchitemref where method=1 and rectype in (" & 41 & ")" & Frdatestr1 & " and v6=2 and v4=" & FilterV4 & " and v5=" & FilterV5 & " and refcode in(select refcode from vchitemref as v where v.vchno=" & "'" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "'" & " and v.rectype in (" & 41 & ") and v.v6=2 and v.v4=" & FilterV4 & " and v.v5=" & FilterV5 & " )"
            TmpCmd1 = TmpCmd1 & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ""
            TmpCmd1 = TmpCmd1 & " group by itemcode,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v"
            TmpCmd1 = TmpCmd1 & " union all "
            ' Block three covers receipt-side rows (method 2) with v6=1. The opening and issue
            ' columns become literal zeros, and the receipt and pending sums carry the data.
            TmpCmd1 = TmpCmd1 & " select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameField & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameField & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            ' Because mqty1, aqty1 and sqty1 are literal 0 in this block, they are never NULL for
            ' these records. The loop therefore always fills the unit groups of a method 2 record.
            If ReportFilters(5) = "All" Then
                TmpCmd1 = TmpCmd1 & " 0 as mopqty, 0 as mqty1,"
                ' Receipt quantity: rows of the same voucher and reference whose vchtype is not 0
                ' and whose method is 2. The loop shows it negated in the Adj. Qty column, so a
                ' stored -4 is displayed and totalled as 4.
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recmqty1,"
                ' Pending quantity has no vchcode, method or vchtype condition. It sums every
                ' rectype 41 row of this item, reference, v4 and v5 in the date range with the
                ' same v6. For example, if one reference has an issue of 10 and a receipt stored
                ' as -4, each receipt record of that reference shows 6.
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as mclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                TmpCmd1 = TmpCmd1 & " 0 as aopqty,0 as aqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recaqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as aclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                TmpCmd1 = TmpCmd1 & "0 as sopqty, 0 as sqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recsqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as sclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "


            Else
                ' "Both" in the receipt blocks follows the same AltUnit and SubUnit split as the
                ' issue blocks. Each set again starts with its own main-unit columns.
                If ReportFilters(5) = "Both" Then

                    If InventorySettings.AltUnit = True Then
                        TmpCmd1 = TmpCmd1 & " 0 as mopqty,0 as mqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recmqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & " 0 as aopqty,0 as aqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recaqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as aclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                    End If
                    If InventorySettings.SubUnit = True Then
                        TmpCmd1 = TmpCmd1 & " 0 as mopqty,0 as mqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recmqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & "0 as sopqty,0 as sqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recsqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as sclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                    End If

                Else
                    ' Single-unit receipt sets: zeros for opqty and qty1, then recqty1 and clqty
                    ' from the quantity column that matches the mode.
                    If ReportFilters(5) = "Main" Then
                        TmpCmd1 = TmpCmd1 & " 0 as opqty,0 as qty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recqty1,"
                        ' As in the m-prefixed form, this closing sum spans the whole reference
                        ' rather than one voucher.
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1) as clqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Else
                        If ReportFilters(5) = "Alternate" Then
                            TmpCmd1 = TmpCmd1 & " 0 as opqty,0 as qty1,"
                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recqty1,"
                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1) as clqty,"
                            TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        Else
                            If ReportFilters(5) = "Sub" Then
                                TmpCmd1 = TmpCmd1 & "0 as opqty,0 as qty1,"
                                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recqty1,"
                                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=1) as clqty,"
                                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                            End If
                        End If
                    End If
                End If
            End If
            ' Receipt blocks put zero in both issue amount columns. They compute recamt and clamt
            ' with the same conditions as the receipt and pending quantities.
            TmpCmd1 = TmpCmd1 & ",0 as opamt "
            TmpCmd1 = TmpCmd1 & ",0 as amt"
            TmpCmd1 = TmpCmd1 & ",(select sum(amount) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=1)as recamt"
            ' Like the pending quantity, clamt is not tied to a voucher, method or vchtype.
            TmpCmd1 = TmpCmd1 & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=1) as clamt"
            ' Outer filter for block three differs from block one only in method 2. Its refcode
            ' subquery still matches on filter 7 and v6=1.
            TmpCmd1 = TmpCmd1 & "  from vchitemref where method=2 and rectype in (" & 41 & ")" & Frdatestr1 & " and v6=1 and v4=" & FilterV4 & " and v5=" & FilterV5 & " and refcode in(select refcode from vchitemref as v where v.vchno=" & "'" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "'" & " and v.rectype in (" & 41 & ") and v.v6=1 and v.v4=" & FilterV4 & " and v.v5=" & FilterV5 & " )"
            TmpCmd1 = TmpCmd1 & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ""
            TmpCmd1 = TmpCmd1 & " group by itemcode,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v"
            TmpCmd1 = TmpCmd1 & " union all "
            ' Block four is the receipt side for v6=2, built the same way as block three.
            TmpCmd1 = TmpCmd1 & " select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameField & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameField & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            If ReportFilters(5) = "All" Then
                TmpCmd1 = TmpCmd1 & " 0 as mopqty, 0 as mqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recmqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as mclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                TmpCmd1 = TmpCmd1 & " 0 as aopqty,0 as aqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recaqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as aclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                TmpCmd1 = TmpCmd1 & "0 as sopqty,0 as sqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recsqty1,"
                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as sclqty,"
                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

            Else
                ' The v6=2 receipt sets for "Both" mirror those of block three line for line,
                ' except for v6.
                If ReportFilters(5) = "Both" Then

                    If InventorySettings.AltUnit = True Then
                        TmpCmd1 = TmpCmd1 & " 0 as mopqty,0 as mqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recmqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & " 0 as aopqty,0 as aqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recaqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as aclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "

                    End If
                    If InventorySettings.SubUnit = True Then
                        TmpCmd1 = TmpCmd1 & " 0 as mopqty,0 as mqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recmqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as mclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                        TmpCmd1 = TmpCmd1 & "0 as sopqty,0 as sqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recsqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as sclqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "

                    End If

                Else
                    ' Single-unit receipt sets for v6=2: zeros for issue, then the receipt and
                    ' reference-wide pending sums for the chosen quantity column.
                    If ReportFilters(5) = "Main" Then
                        TmpCmd1 = TmpCmd1 & " 0 as opqty,0 as qty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recqty1,"
                        TmpCmd1 = TmpCmd1 & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2) as clqty,"
                        TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Else
                        If ReportFilters(5) = "Alternate" Then
                            TmpCmd1 = TmpCmd1 & " 0 as opqty,0 as qty1,"
                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recqty1,"
                            TmpCmd1 = TmpCmd1 & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2) as clqty,"
                            TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        Else
                            If ReportFilters(5) = "Sub" Then
                                TmpCmd1 = TmpCmd1 & "0 as opqty,0 as qty1,"
                                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recqty1,"
                                TmpCmd1 = TmpCmd1 & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & tmpdatestr1 & " and ip.v6=2) as clqty,"
                                TmpCmd1 = TmpCmd1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                            End If
                        End If
                    End If
                End If
            End If
            TmpCmd1 = TmpCmd1 & ",0 as opamt "
            TmpCmd1 = TmpCmd1 & ",0 as amt"
            TmpCmd1 = TmpCmd1 & ",(select sum(amount) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & tmpdatestr1 & " and ip.v6=2)as recamt"
            TmpCmd1 = TmpCmd1 & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & tmpdatestr1 & " and ip.v6=2) as clamt"
            ' Outer filter for block four: method 2 and v6=2, with the reference kept only when
            ' filter 7's voucher appears among its v6=2 rows.
            TmpCmd1 = TmpCmd1 & "  from vchitemref where method=2 and rectype in (" & 41 & ")" & Frdatestr1 & " and v6=2 and v4=" & FilterV4 & " and v5=" & FilterV5 & " and refcode in(select refcode from vchitemref as v where v.vchno=" & "'" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "'" & " and v.rectype in (" & 41 & ") and v.v6=2 and v.v4=" & FilterV4 & " and v.v5=" & FilterV5 & " )"
            TmpCmd1 = TmpCmd1 & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' The final ORDER BY sorts the whole union by date, then ref no and reference code,
            ' then method, voucher code and item serial. So for the same date and reference, issue
            ' records (method 1) come before method 2 records.
            TmpCmd1 = TmpCmd1 & " group by itemcode,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v order by dated,refno,refcode,method,vchcode,itemsrno"
            Dim clamt As Double
            clamt = 0 : DblQty = 0
            Dim rcdtmpstr As ADODB.Recordset
            rcdtmpstr = New ADODB.Recordset
            ' Runs the built statement. The returned recordset is read forward once, using EOF and
            ' MoveNext.
            rcdtmpstr = AppGlobals.RunSqlQueryReturn(TmpCmd1, 1)
            ' Starts at 1 so the first record already moves the progress bar.
            tmpcntrecdNO = 1
            ' One list item is added for each record read, in the order set by the ORDER BY above.
            Do While rcdtmpstr.EOF = False
                ' The loop ends as soon as AppGlobals.reportAbort is True, and rows already added
                ' stay in the list. This method only ever sets the flag to True, at the short
                ' refresh path and at the end. It must therefore be False on entry for any row to
                ' appear.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Percentage of records read: record 1 of 4 gives 25 and record 4 of 4 gives 100.
                ' It divides by RecordCount, so it depends on the recordset reporting a positive
                ' count.
                PrgressBar.Value = ((tmpcntrecdNO / rcdtmpstr.RecordCount) * 100)
                tmpcntrecdNO = tmpcntrecdNO + 1
                ' Slots 0 to 37 are blanked for each record so that no cell text from the previous
                ' record stays in the reused buffer.
                tmpMydata(0) = ""
                tmpMydata(1) = ""
                tmpMydata(2) = ""
                tmpMydata(3) = ""
                tmpMydata(4) = ""
                tmpMydata(5) = ""
                tmpMydata(6) = ""
                tmpMydata(7) = ""
                tmpMydata(8) = ""
                tmpMydata(9) = ""
                tmpMydata(10) = ""
                tmpMydata(11) = ""
                tmpMydata(12) = ""
                tmpMydata(13) = ""
                tmpMydata(14) = ""
                tmpMydata(15) = ""
                tmpMydata(16) = ""
                tmpMydata(17) = ""
                tmpMydata(18) = ""
                tmpMydata(19) = ""
                tmpMydata(20) = ""
                tmpMydata(21) = ""
                tmpMydata(22) = ""
                tmpMydata(23) = ""
                tmpMydata(24) = ""
                tmpMydata(25) = ""
                tmpMydata(26) = ""
                tmpMydata(27) = ""
                tmpMydata(28) = ""
                tmpMydata(29) = ""
                tmpMydata(30) = ""
                tmpMydata(31) = ""
                tmpMydata(32) = ""
                tmpMydata(33) = ""
                tmpMydata(34) = ""
                tmpMydata(35) = ""
                tmpMydata(36) = ""
                tmpMydata(37) = ""
                ' ColCnt is both the cell position in tmpMydata and the index into
                ' Throw_Total_Footer. Every branch below advances it by exactly one per column,
                ' always five per unit group. So cell n stays under header n, and its total lands
                ' in footer slot n.
                ColCnt = 0
                ' DblQty takes the issue quantity with NULL read as 0. Modes "All" and "Both" take
                ' it from mqty1, the others from qty1.
                If ReportFilters(5) = "All" Or ReportFilters(5) = "Both" Then
                    If IsDBNull(rcdtmpstr.Fields("mqty1").Value) = True Then
                        DblQty = 0
                    Else
                        DblQty = rcdtmpstr.Fields("mqty1").Value
                    End If
                Else
                    If IsDBNull(rcdtmpstr.Fields("qty1").Value) = True Then
                        DblQty = 0
                    Else
                        DblQty = rcdtmpstr.Fields("qty1").Value
                    End If
                End If

                clamt = 0
                If ReportFilters(5) = "All" Or ReportFilters(5) = "Both" Then
                    If IsDBNull(rcdtmpstr.Fields("mclqty").Value) = False Then
                        clamt = 0
                    Else
                        clamt = rcdtmpstr.Fields("mclqty").Value
                    End If
                Else
                    If IsDBNull(rcdtmpstr.Fields("clqty").Value) = False Then
                        clamt = 0
                    Else
                        clamt = rcdtmpstr.Fields("clqty").Value
                    End If
                End If
                ' The date cell uses LocalDate when the company date type equals CompStr2, and the
                ' fixed dd-MM-yyyy pattern otherwise.
                If AppGlobals.Comp_CompanyDateType = CompStr2 Then
                    tmpMydata(ColCnt) = LocalDate(rcdtmpstr.Fields("dated").Value)
                Else
                    tmpMydata(ColCnt) = Format(rcdtmpstr.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ColCnt = ColCnt + 1
                ' The Ref. No. column shows refno from the record.
                tmpMydata(ColCnt) = rcdtmpstr.Fields("refno").Value
                ColCnt = ColCnt + 1
                ' The tracking cell is taken from t1 only when filter 9 is "Y", matching the
                ' optional header column, and ColCnt moves only when it is written.
                If ReportFilters(9) = "Y" Then
                    tmpMydata(ColCnt) = rcdtmpstr.Fields("t1").Value
                    ColCnt = ColCnt + 1
                End If
                ' The W.O. No. column shows vchno with spaces trimmed. The next cell is the short
                ' name that Vchtype2ShortName gives for the numeric vchtype.
                tmpMydata(ColCnt) = Trim(rcdtmpstr.Fields("vchno").Value)
                ColCnt = ColCnt + 1
                tmpMydata(ColCnt) = AppGlobals.Vchtype2ShortName(rcdtmpstr.Fields("vchtype").Value)
                ColCnt = ColCnt + 1
                ' Mode "All" writes three five-cell groups in header order: main, alternate, sub.
                If ReportFilters(5) = "All" Then
                    ' A group is filled only when its issue sum is not NULL. Method 2 records
                    ' carry a literal 0 there, so they always show the group. An issue record
                    ' shows it only when its voucher has issue rows with a non-zero vchtype.
                    If IsDBNull(rcdtmpstr.Fields("mqty1").Value) = False Then
                        tmpMydata(ColCnt) = rcdtmpstr.Fields("munit").Value
                        ColCnt = ColCnt + 1
                        ' Issue records fill Generated (v6=1) or Consumed (v6=2) and leave Adj.
                        ' and Pending empty. All other records leave Generated and Consumed empty
                        ' and fill Adj. and Pending.
                        If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                            ' v6 1 and v6 2 each fill one of the two cells. A record with any
                            ' other v6 still advances ColCnt past both, so the cells after them
                            ' stay aligned.
                            If rcdtmpstr.Fields("v6").Value = 1 Then '  if original
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                ' A blank footer slot is set to 0 first so that CDbl can read it.
                                ' The running total is stored back as formatted text and parsed
                                ' again on the next record. For example, 5 then 2.5 in this column
                                ' leave the slot holding Digit_Format(7.5, 2).
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            If rcdtmpstr.Fields("v6").Value = 2 Then '  if rectifiec 
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            ' Adj. and Pending are empty for issue records. These two increments
                            ' keep the group at five cells.
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        Else
                            ' Receipt path: the Generated and Consumed cells are skipped first.
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            ' A NULL receipt sum leaves the Adj. cell empty and adds nothing to
                            ' its footer slot.
                            If IsDBNull(rcdtmpstr.Fields("recmqty1").Value) = True Then
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            Else
                                ' Multiplying by -1 flips the sign. A stored receipt of -4
                                ' displays and totals as 4, and a positive one shows as negative.
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recmqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recmqty1").Value * -1), 2)
                                ColCnt = ColCnt + 1
                            End If

                            ' Pending comes from mclqty, the sum over the whole reference. It is
                            ' added to its own footer column, so the footer shows the total of the
                            ' pending values of all receipt records listed.
                            tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mclqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                            Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mclqty").Value), 2)
                            ColCnt = ColCnt + 1
                        End If

                    Else
                        ' With no issue sum, five empty cells hold the place of the main group so
                        ' the alternate group still starts at the right column.
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If

                    ' The alternate group repeats the main logic on aqty1, recaqty1, aclqty and
                    ' aunit. Its NULL test is separate, so one group can be blank while another is
                    ' filled.
                    If IsDBNull(rcdtmpstr.Fields("aqty1").Value) = False Then
                        tmpMydata(ColCnt) = rcdtmpstr.Fields("aunit").Value
                        ColCnt = ColCnt + 1
                        If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                            If rcdtmpstr.Fields("v6").Value = 1 Then
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                            If rcdtmpstr.Fields("v6").Value = 2 Then
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If

                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        Else                        'if issue end
                            ' On the receipt path the alternate Generated and Consumed cells stay
                            ' empty, as in the main group.
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If IsDBNull(rcdtmpstr.Fields("recaqty1").Value) = True Then
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            Else
                                ' Same sign flip as for the main unit. The alternate Adj. total is
                                ' kept in its own footer slot five columns further on.
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recaqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recaqty1").Value * -1), 2)
                                ColCnt = ColCnt + 1
                            End If

                            ' The alternate pending value, reference-wide, is added to the
                            ' alternate Pending footer slot.
                            tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("aclqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                            Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("aclqty").Value), 2)
                            ColCnt = ColCnt + 1
                        End If

                    Else
                        ' Placeholder cells for a blank alternate group keep the sub group at its
                        ' header position.
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If
                    ' The sub group repeats the same logic on the s-prefixed columns and is the
                    ' last group of an "All" row.
                    If IsDBNull(rcdtmpstr.Fields("sqty1").Value) = False Then
                        tmpMydata(ColCnt) = rcdtmpstr.Fields("sunit").Value
                        ColCnt = ColCnt + 1
                        If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                            If rcdtmpstr.Fields("v6").Value = 1 Then
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If

                            If rcdtmpstr.Fields("v6").Value = 2 Then
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                ColCnt = ColCnt + 1
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If

                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        Else                        'if issue end
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            If IsDBNull(rcdtmpstr.Fields("recsqty1").Value) = True Then
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            Else
                                ' The sub Adj. cell is negated like the others, and a NULL receipt
                                ' leaves it empty.
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recsqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recsqty1").Value * -1), 2)
                                ColCnt = ColCnt + 1
                            End If

                            ' Sub Pending is the last cell written for an "All" row. ColCnt ends
                            ' here at the total column count.
                            tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("sclqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                            Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("sclqty").Value), 2)
                            ColCnt = ColCnt + 1
                        End If

                    Else
                        ' Five empty cells when the sub issue sum is NULL. These are the final
                        ' cells of the row.
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                        tmpMydata(ColCnt) = ""
                        ColCnt = ColCnt + 1
                    End If

                Else           'if not all
                    ' In mode "Both" the row follows the header tests. It writes a main and an
                    ' alternate group when AltUnit is on, then a main and a sub group when SubUnit
                    ' is on. With neither on, no quantity cells are written, matching the header.
                    If ReportFilters(5) = "Both" Then
                        If InventorySettings.AltUnit = True Then
                            ' This main group uses the same NULL test and cell rules as in mode
                            ' "All".
                            If IsDBNull(rcdtmpstr.Fields("mqty1").Value) = False Then
                                tmpMydata(ColCnt) = rcdtmpstr.Fields("munit").Value
                                ColCnt = ColCnt + 1
                                If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                                    If rcdtmpstr.Fields("v6").Value = 1 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If rcdtmpstr.Fields("v6").Value = 2 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1

                                Else                     'if issue end
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If IsDBNull(rcdtmpstr.Fields("recmqty1").Value) = True Then
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recmqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recmqty1").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mclqty").Value), 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                    Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mclqty").Value), 2)
                                    ColCnt = ColCnt + 1
                                End If

                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If


                            ' The alternate group for "Both", written only under AltUnit, directly
                            ' after the first main group.
                            If IsDBNull(rcdtmpstr.Fields("aqty1").Value) = False Then
                                tmpMydata(ColCnt) = rcdtmpstr.Fields("aunit").Value
                                ColCnt = ColCnt + 1
                                If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                                    If rcdtmpstr.Fields("v6").Value = 1 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If rcdtmpstr.Fields("v6").Value = 2 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("aqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1

                                Else                   'if issue end
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If IsDBNull(rcdtmpstr.Fields("recaqty1").Value) = True Then
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recaqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recaqty1").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("aclqty").Value), 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                    Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("aclqty").Value), 2)
                                    ColCnt = ColCnt + 1
                                End If
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        End If
                        ' SubUnit part: a main group again, then the sub group. With both settings
                        ' on the row holds four groups, in the same order as the headers.
                        If InventorySettings.SubUnit = True Then
                            ' This repeats the main group cell for cell, so when both settings are
                            ' on the two main groups of a row show the same values, and both feed
                            ' their own footer slots.
                            If IsDBNull(rcdtmpstr.Fields("mqty1").Value) = False Then
                                tmpMydata(ColCnt) = rcdtmpstr.Fields("munit").Value
                                ColCnt = ColCnt + 1
                                If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                                    If rcdtmpstr.Fields("v6").Value = 1 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If rcdtmpstr.Fields("v6").Value = 2 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                Else                     'if issue end
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If IsDBNull(rcdtmpstr.Fields("recmqty1").Value) = True Then
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recmqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recmqty1").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("mclqty").Value), 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                    Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("mclqty").Value), 2)
                                    ColCnt = ColCnt + 1
                                End If
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If


                            ' The sub group for "Both" closes the row when SubUnit is on.
                            If IsDBNull(rcdtmpstr.Fields("sqty1").Value) = False Then
                                tmpMydata(ColCnt) = rcdtmpstr.Fields("sunit").Value
                                ColCnt = ColCnt + 1
                                If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                                    If rcdtmpstr.Fields("v6").Value = 1 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If
                                    If rcdtmpstr.Fields("v6").Value = 2 Then
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("sqty1").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                Else                   'if issue End
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                    If IsDBNull(rcdtmpstr.Fields("recsqty1").Value) = True Then
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recsqty1").Value * -1), 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recsqty1").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                    tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("sclqty").Value), 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                    Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("sclqty").Value), 2)
                                    ColCnt = ColCnt + 1
                                End If
                            Else
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            End If
                        End If

                    Else
                        ' Single-unit modes write one five-cell group using the unprefixed
                        ' columns, with the issue quantity taken from DblQty as read above.
                        If IsDBNull(DblQty) = False Then 'IF COND. FOR OREVIUES BLANK QTY
                            ' The unit name is always written here, even for records with no issue
                            ' rows.
                            tmpMydata(ColCnt) = rcdtmpstr.Fields("unit").Value
                            ColCnt = ColCnt + 1
                            If rcdtmpstr.Fields("method").Value = 1 Then ' if issue
                                If rcdtmpstr.Fields("v6").Value = 1 Then
                                    ' A zero issue quantity, including a NULL sum read as 0 above,
                                    ' gives an empty cell and adds nothing to the footer. The
                                    ' "All" and "Both" paths instead print a zero sum that is not
                                    ' NULL.
                                    If DblQty = 0 Then
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = Digit_Format(DblQty, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + DblQty, 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If
                                ' The v6=2 record fills the Consumed cell under the same zero
                                ' rule. v6 is checked separately, so exactly one of the two cells
                                ' can hold a value.
                                If rcdtmpstr.Fields("v6").Value = 2 Then
                                    If DblQty = 0 Then
                                        tmpMydata(ColCnt) = ""
                                        ColCnt = ColCnt + 1
                                    Else
                                        tmpMydata(ColCnt) = Digit_Format(DblQty, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                        Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + DblQty, 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                End If

                                ' Adj. and Pending stay empty for issue records in single-unit
                                ' mode too.
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                            Else                       'if issue End
                                ' Receipt path in single-unit mode: the Generated and Consumed
                                ' cells are skipped before the receipt and pending cells.
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                tmpMydata(ColCnt) = ""
                                ColCnt = ColCnt + 1
                                ' The Adj. cell shows the receipt quantity negated, and is left
                                ' blank when the sum is NULL.
                                If IsDBNull(rcdtmpstr.Fields("recqty1").Value) = True Then
                                    tmpMydata(ColCnt) = ""
                                    ColCnt = ColCnt + 1
                                Else
                                    tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("recqty1").Value * -1), 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                    Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("recqty1").Value * -1), 2)
                                    ColCnt = ColCnt + 1
                                End If

                                ' The Pending cell comes from clqty, summed over the whole
                                ' reference, and is added to the last footer slot of the group.
                                tmpMydata(ColCnt) = Digit_Format(CDbl(rcdtmpstr.Fields("clqty").Value), 2)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                                Throw_Total_Footer(ColCnt) = Digit_Format(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rcdtmpstr.Fields("clqty").Value), 2)
                                ColCnt = ColCnt + 1
                            End If
                        Else
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                            tmpMydata(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                    End If
                End If

                ' The buffer becomes the item text and its subitems in order. Slot 0, the date, is
                ' shown in the first column and each later slot goes under the column with the
                ' same position.
                TmpListItm = New ListViewItem(tmpMydata)
                ' The Tag packs vchcode, series and vchtype, each followed by a semicolon. For
                ' example, vchcode 105, series 2 and vchtype 12 give "105;2;12;".
                TmpListItm.Tag = rcdtmpstr.Fields("vchcode").Value & ";" & rcdtmpstr.Fields("series").Value & ";" & rcdtmpstr.Fields("vchtype").Value & ";"
                ' Rows are added one at a time as each record is read.
                MastList.Items.Add(TmpListItm)
                ' This call is needed to reach the end of the recordset. Without it EOF never
                ' becomes True and the loop repeats the same record forever.
                rcdtmpstr.MoveNext()
            Loop
        End If
        ' Reached from both the short refresh path and the full load. Detail view, grid lines and
        ' full-row selection are set each time, so they hold even when no rows were added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True on every exit. The abort flag stays True until other code
        ' clears it, and the fill loop would add no rows if this method ran with it still set.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The progress bar is hidden on both paths once work ends, whether the loop finished, was
        ' aborted or never ran.
        PrgressBar.Visible = False

        ' Pending window messages are processed so the hidden progress bar and the filled list are
        ' repainted before control returns to the caller.
        Application.DoEvents()

    End Sub




End Class
