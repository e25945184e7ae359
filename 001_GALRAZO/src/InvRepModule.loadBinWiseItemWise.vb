' Builds a bin-wise stock report in a ListView as on a chosen date. It first lays out columns from
' the Y flags in ReportFilters. It then runs one SQL query that totals main, alternate and sub
' quantities and amount per location and bin, and adds a grid row for each result. When flag 13 is
' set, a second query per bin row lists the items held there, priced through
' MasterData.ItemBinCosting and drawn in a different color. Bin-row quantities and amounts are
' added into Throw_Total_Footer at the same index as their column, so the footer totals line up
' with the grid. Each row's Tag carries a semicolon list of filters for a drill-down into one bin
' or one item's ledger.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class InvRepModule

#Region "Loading"
    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is the as-on date and slot 1 picks the item scope
    ''' (ALL, GROUP, ONE, SELECTED, CATEGORY), with 2 and 3 holding the group, item or category
    ''' name. Slot 4 picks the bin scope (ALL, Under MC, ONE), with 5 and 6 holding its names, and
    ''' slots 7 to 13 are compared with "Y". Throw_Total_Footer needs a slot for every column index
    ''' the rows use, which reaches 11 when all flags are set.
    ''' </summary>
    Public Sub loadBinWiseItemWise(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType below. A match routes the header date
        ' through as_old, and any other date type prints it as dd-MM-yyyy.
        Const BSDate As String = CompanyDateTypeAD
        ' Counts the records read so far, starting at 1, and drives the progress bar as a
        ' percentage of the record count.
        Dim llgStkReportItemI As Long
        Dim mQry As String
        ' ReportReload is ByRef and every load sets it True. So once a report has loaded, a call
        ' with RefreshReport checked takes this path, runs no query and goes straight to the
        ' closing steps.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Execution falls through from here to the closing steps at the end of the method,
            ' which set these same flags again and hide the bar again.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else
            ' Marks that a report is now on screen, so the caller's next call with RefreshReport
            ' checked is routed to the stop path above instead of reloading.
            ReportReload = True
            Dim mRow As Integer

            LableHading.Text = "Bin Wise Item Wise Stock"
            ' Items and columns are both cleared because the column set depends on the current
            ' flags. Columns left over from an earlier report would shift every cell index used
            ' below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column 0 always exists. With item lines (flag 13) it holds both bin names and item
            ' names, since item rows write IName into cell 0.
            If ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Bin Name/Item Name", 200, HorizontalAlignment.Left)

            Else
                MastList.Columns.Add("Bin No", 200, HorizontalAlignment.Left)
            End If
            ' Columns are added in exactly the order the row code fills TmpArr and indexes
            ' Throw_Total_Footer: bin, location, main unit and quantity, main price, alternate
            ' unit and quantity, alternate price, sub unit and quantity, sub price, value.
            ' Reordering or adding a column here without the same change in all four row builders
            ' misaligns every cell and footer total.
            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Total Bin Qty.", 150, HorizontalAlignment.Right)
            End If
            ' A price column appears only when both its quantity flag and flag 12 are Y. With
            ' every flag set the grid has 12 columns, indexes 0 to 11, which fit inside the 15
            ' slots of TmpArr.
            If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Main Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Alt. Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Sub Price", 150, HorizontalAlignment.Right)
            End If
            ' The value column always comes last. For example, with only flags 8, 9 and 12 set the
            ' columns are bin, location, unit, quantity, main price and value, so value sits at
            ' index 5.
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
            End If
            ' Details view is what makes the columns and subitem cells visible at all.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called a second time now that the columns exist. The texts assigned to Lbl_Header2,
            ' Lbl_Header4 and Lbl_Header5 below replace what those labels hold after it runs.
            ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Header 2 describes the item scope from filter 1. A value outside the five handled
            ' here leaves the label untouched by this method.
            If ReportFilters.Item(1) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(1) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(3)
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(3)
            End If
            ' Header 4 describes the bin scope. For Under MC and ONE, the name shown is the same
            ' name that is later turned into a code for the SQL filter.
            If ReportFilters.Item(4) = "ALL" Then
                Lbl_Header4.Text = "All Bin"
            ElseIf ReportFilters.Item(4) = "Under MC" Then
                Lbl_Header4.Text = "Under MC : " & ReportFilters.Item(5)
            ElseIf ReportFilters.Item(4) = "ONE" Then
                Lbl_Header4.Text = "Bin Name : " & ReportFilters.Item(6)
            End If

            ' Filter 0 must be a date string that CDate can parse. It is parsed again for every
            ' DateToSql call in the query text, so a bad value fails here before any query runs.
            If AppGlobals.Comp_CompanyDateType = BSDate Then
                Lbl_Header5.Text = "Report as on : " & as_old(CDate(ReportFilters.Item(0)))
            Else
                Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy")
            End If
            ' Holds one row's cell texts by column index. It is reused for every bin and item row,
            ' which is why slots 0 to 13 are cleared before each row is built.
            Dim TmpArr(14) As String
            CreateTemp("BinWiseItemWise", MastList)
            Dim lvItem As ListViewItem
            Dim vchtypeall As String
            ' The two lists differ only in voucher type 39: it is counted when the job-work
            ' transfer quantity setting is on and excluded with the others when it is off. The
            ' same text is pasted into the outer query, every correlated subquery and both item
            ' queries, so all sums follow one rule.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                vchtypeall = "vchtype not in(12,13,26,27,28,29,30,31,32,36)"
            Else
                vchtypeall = "vchtype not in(12,13,26,27,28,29,30,31,32,39,36)"
            End If
            Dim NewDetailPrice As Double = 0
            ' Holds the ItemBinCosting result for the current item line. It fills that line's
            ' value cell and is divided by each of its quantities to give the item prices.
            Dim PreviousOpnPrice As Double = 0
            ' Set for each bin record. True sends the record through the first branch below; it is
            ' False only when flag 7 is Y and all three quantity sums are zero.
            Dim WriteItemOpn As Boolean = False
            ' The outer query re-sums the inner per-item rows into one row per location, bin and
            ' unit-name combination. A bin and location holding items with different unit names
            ' therefore yields several rows, one for each distinct set of main, alternate and sub
            ' unit names.
            mQry = "select mastercode1,mastercode2,Binname,mcname,sum(mqty1) as mqty,sum(aqty1) as aqty,sum(sqty1) as sqty,sum(amt1) as amt,munit,Aunit,Sunit from (select mastercode1,mastercode2"
            ' Bin (mastercode2) and location (mastercode1) names are looked up in master1 by code.
            ' A code with no master row gives NULL, which the row code below shows as an empty
            ' cell.
            mQry = mQry & ",(select name from master1 as m3 where m3.code=masterbinitem.mastercode2) as BinName"
            mQry = mQry & ",(select name from master1 as m2 where m2.code=masterbinitem.mastercode1) as MCName"

            ' All six branches below add the same columns: Mqty1, Aqty1, Sqty1, the three unit
            ' names and Amt1. They differ only in what each correlated subquery compares location
            ' and bin against. Where a branch uses a fixed code, the WHERE clause appended later
            ' limits the outer rows to that same code, so each subquery still sums exactly the
            ' rows of its own group.
            If ReportFilters.Item(4) = "ALL" Then
                If ReportFilters.Item(8) = "Y" Then
                    ' Each sum keeps the outer query's exclusions: vouchers listed in tran2 with
                    ' rectype 16 and trantype 1, and vouchers in tran1 caught by the adjrectype,
                    ' vchtype or SeriesCode test. Because SQL evaluates AND before OR, that test
                    ' excludes a voucher when it has both adjrectype 25 or 8 and vchtype 9 or 2,
                    ' or when its series alone is in the list. A change here must be copied into
                    ' every subquery and the outer WHERE.
                    mQry = mQry & ",(select sum(v1) from masterbinitem as m4 where m4." & vchtypeall & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    ' The comparison is inclusive, so a voucher dated on the as-on day itself is
                    ' counted.
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Mqty1"
                    mQry = mQry & ",(select sum(v2) from masterbinitem as m5 where m5." & vchtypeall & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Aqty1"
                    mQry = mQry & ",(select sum(v3) from masterbinitem as m6 where m6." & vchtypeall & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & " ) as Sqty1"
                    ' Unit names come from the item's own master row: its v1, v4 and v8 hold the
                    ' codes of the main, alternate and sub unit masters, whose names are returned.
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"

                    ' v6 is summed as the amount. The outer query totals it as amt, which fills
                    ' the value cell and, divided by a quantity, each bin-row price.
                    mQry = mQry & ",(select sum(v6) from masterbinitem as m7 where m7." & vchtypeall & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and " & " m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Amt1"
                Else
                    ' Without the location split, these sums match on location, bin and item, so
                    ' each location row of a bin carries only that location's quantities, in step
                    ' with the outer query's grouping by location.
                    mQry = mQry & ",(select sum(v1) from masterbinitem as m4 where m4." & vchtypeall & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & " ) as Mqty1"
                    mQry = mQry & ",(select sum(v2) from masterbinitem as m5 where m5." & vchtypeall & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Aqty1"
                    mQry = mQry & ",(select sum(v3) from masterbinitem as m6 where m6." & vchtypeall & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Sqty1"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"

                    mQry = mQry & ",(select sum(v6) from masterbinitem as m7 where m7." & vchtypeall & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Amt1"
                End If
            ElseIf ReportFilters.Item(4) = "Under MC" Then
                If ReportFilters.Item(8) = "Y" Then
                    ' The location is fixed to the code of the Under MC name in filter 5. Because
                    ' the outer WHERE limits mastercode1 to that same code, the result equals
                    ' correlating on the row's own location.
                    mQry = mQry & ",(select sum(v1) from masterbinitem as m4 where m4." & vchtypeall & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and m4.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Mqty1"
                    mQry = mQry & ",(select sum(v2) from masterbinitem as m5 where m5." & vchtypeall & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1= " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and m5.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Aqty1"
                    mQry = mQry & ",(select sum(v3) from masterbinitem as m6 where m6." & vchtypeall & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and m6.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Sqty1"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    mQry = mQry & ",(select sum(v6) from masterbinitem as m7 where m7." & vchtypeall & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " and m7.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Amt1"
                Else
                    ' Under MC without the location split correlates the sums on location, bin and
                    ' item, so each row carries only the chosen location's quantities.
                    mQry = mQry & ",(select sum(v1) from masterbinitem as m4 where m4." & vchtypeall & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Mqty1"
                    mQry = mQry & ",(select sum(v2) from masterbinitem as m5 where m5." & vchtypeall & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Aqty1"
                    mQry = mQry & ",(select sum(v3) from masterbinitem as m6 where m6." & vchtypeall & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Sqty1"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    mQry = mQry & ",(select sum(v6) from masterbinitem as m7 where m7." & vchtypeall & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Amt1"
                End If
            ElseIf ReportFilters.Item(4) = "ONE" Then
                If ReportFilters.Item(8) = "Y" Then
                    ' Here the bin is fixed to the code of filter 6, looked up as master type 130.
                    ' That is the type the outer query requires of mastercode2 and the same code
                    ' the outer WHERE later restricts it to.
                    mQry = mQry & ",(select sum(v1) from masterbinitem as m4 where m4." & vchtypeall & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 130, 0) & " and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Mqty1"
                    mQry = mQry & ",(select sum(v2) from masterbinitem as m5 where m5." & vchtypeall & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 130, 0) & " and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Aqty1"
                    mQry = mQry & ",(select sum(v3) from masterbinitem as m6 where m6." & vchtypeall & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and  m6.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 130, 0) & " and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Sqty1"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    mQry = mQry & ",(select sum(v6) from masterbinitem as m7 where m7." & vchtypeall & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 130, 0) & " and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Amt1"
                Else
                    ' With a single bin and no location split, the sums correlate on location, bin
                    ' and item, so each location row of the bin carries only that location's
                    ' quantities.
                    mQry = mQry & ",(select sum(v1) from masterbinitem as m4 where m4." & vchtypeall & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Mqty1"
                    mQry = mQry & ",(select sum(v2) from masterbinitem as m5 where m5." & vchtypeall & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Aqty1"
                    mQry = mQry & ",(select sum(v3) from masterbinitem as m6 where m6." & vchtypeall & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "  ) as Sqty1"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    mQry = mQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    mQry = mQry & ",(select sum(v6) from masterbinitem as m7 where m7." & vchtypeall & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                    mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                    mQry = mQry & "   ) as Amt1"
                End If
            End If
            ' Only rows whose item is a type 6 master and whose bin is a type 130 master are read.
            ' The rows also pass the same voucher exclusions and as-on date as the subqueries.
            mQry = mQry & " from masterbinitem where " & vchtypeall & " and mastercode in(select code from master1 as m where m.mastertype=6) and mastercode2 in(select code from master1 as m where m.mastertype=130) and vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            mQry = mQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
            ' The item scope appends one condition on mastercode, and ALL appends nothing. The
            ' same chain is repeated in both item queries below, so a new scope has to be added in
            ' all three places.
            If ReportFilters.Item(1) = "ALL" Then
                mQry = mQry & ""
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                ' The -1 follows FindLeafNode's text directly. For example, a result of "5,7,"
                ' produces parentgrp in (5,7,-1).
                mQry = mQry & " and  mastercode in (select code from master1 where parentgrp in (" & FindLeafNode(ReportFilters.Item(2)) & "-1))"
            ElseIf ReportFilters.Item(1) = "ONE" Then
                mQry = mQry & " and mastercode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 6, 0) & " "
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is pasted into the IN list as it stands, so it must
                ' already hold item codes in SQL list form before the report runs.
                mQry = mQry & " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                ' Category scope keeps items listed in mastercategory under the code of the
                ' category named in filter 3.
                mQry = mQry & " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 121, 0) & ")"
            End If
            ' Bin scope narrows the rows to one location code (Under MC, filter 5) or one bin code
            ' (ONE, filter 6). These are the restrictions the fixed-code subqueries above depend
            ' on.
            If ReportFilters.Item(4) = "ALL" Then
                mQry = mQry & ""
            ElseIf ReportFilters.Item(4) = "Under MC" Then
                mQry = mQry & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(5), 11, 0) & " "
            ElseIf ReportFilters.Item(4) = "ONE" Then
                mQry = mQry & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(6), 130, 0) & " "
            End If
            ' The inner grouping yields one row per location, bin and item, which is the key every
            ' correlated subquery matches on.
            mQry = mQry & " group by mastercode1,mastercode2,mastercode"
            ' Rows come out sorted by bin name and then location name, so all locations of one bin
            ' sit together in the grid.
            mQry = mQry & " ) as v group by mastercode1,mastercode2,Binname,mcname,munit,Aunit,Sunit order by BinName,MCName"

            ' The Recordset created here is replaced by the query result, whose RecordCount then
            ' scales the progress bar.
            Dim rsCust As New ADODB.Recordset
            rsCust = QueryExecutor.RunSqlQueryReturn(mQry, 1)
            ' Starting at 1 means the first record shows 1/RecordCount. With 4 records the bar
            ' reads 25, 50, 75 and 100.
            llgStkReportItemI = 1
            mRow = 0
            Dim mbinCode As Long = -1
            Dim mmcCode As Long = -1
            Dim mItemcode As Long = -1
            ' Reads the outer result one bin row at a time. An empty result skips the loop and
            ' leaves the grid with headers only.
            While rsCust.EOF = False
                ' This method never clears AppGlobals.reportAbort and sets it True at its end. The
                ' loop therefore reads records only if other code has reset the flag to False
                ' before this call, and it stops before the next record once the flag is True.
                If AppGlobals.reportAbort = True Then Exit While
                ' The quotient is a Double assigned to the Integer Value property, converted
                ' implicitly under Option Strict Off.
                PrgressBar.Value = llgStkReportItemI / rsCust.RecordCount * 100
                llgStkReportItemI = llgStkReportItemI + 1
                TmpArr(0) = ""
                TmpArr(1) = ""
                TmpArr(2) = ""
                TmpArr(3) = ""
                TmpArr(4) = ""
                TmpArr(5) = ""
                TmpArr(6) = ""
                TmpArr(7) = ""
                TmpArr(8) = ""
                TmpArr(9) = ""
                TmpArr(10) = ""
                TmpArr(11) = ""
                TmpArr(12) = ""
                TmpArr(13) = ""
                WriteItemOpn = False
                ' With flag 7 set, a record with any nonzero main, alternate or sub quantity sets
                ' WriteItemOpn, and one with all three zero leaves it False for the Else branch
                ' further down. Without flag 7, every record enters the first branch, where a zero
                ' main quantity then drops it.
                If ReportFilters.Item(7) = "Y" Then
                    If rsCust.Fields("Mqty").Value <> 0 Or rsCust.Fields("aqty").Value <> 0 Or rsCust.Fields("sqty").Value <> 0 Then
                        WriteItemOpn = True
                    End If
                Else
                    WriteItemOpn = True
                End If
                ' Cell 0 holds the bin name, so the other cells of a bin row are filled from index
                ' 1 on.
                mRow = 1
                If WriteItemOpn Then
                    ' Without filter 7 this branch writes a row only when its main quantity is
                    ' nonzero, so the main price below never divides by zero. With filter 7 every
                    ' row reaching here holds some quantity and is written, even one whose main
                    ' quantity is zero but its alternate or sub quantity is not.
                    If rsCust.Fields("Mqty").Value <> 0 Or ReportFilters.Item(7) = "Y" Then
                        ' A bin code without a master1 name comes back NULL from the lookup and is
                        ' shown as an empty cell.
                        If IsDBNull(rsCust.Fields("BinName").Value) Then
                            TmpArr(0) = ""
                        Else
                            TmpArr(0) = rsCust.Fields("BinName").Value
                        End If
                        ' The location cell is written only when its column exists. In either
                        ' outcome, mRow moves past it, so later cells stay aligned with the
                        ' header.
                        If ReportFilters.Item(8) = "Y" Then
                            If IsDBNull(rsCust.Fields("MCName").Value) Then
                                TmpArr(mRow) = ""
                                mRow = mRow + 1
                            Else
                                TmpArr(mRow) = rsCust.Fields("MCName").Value
                                mRow = mRow + 1
                            End If
                        End If
                        ' The unit cell and the quantity cell are written as a pair, matching the
                        ' two columns added for flag 9.
                        If ReportFilters.Item(9) = "Y" Then
                            TmpArr(mRow) = rsCust.Fields("Munit").Value
                            mRow = mRow + 1
                            TmpArr(mRow) = Qty2Str(rsCust.Fields("Mqty").Value, InventorySettings.QtyDecimal)
                            ' A blank footer slot is seeded with 0 first, because CDbl cannot
                            ' convert empty text.
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            ' The running total is kept as text in the slot whose index matches
                            ' this column. For example, a slot holding 12.5 plus a record quantity
                            ' of 3 becomes Val2Str(15.5, 2). Only bin rows add to the footer and
                            ' item lines never do, so stock is not counted twice.
                            Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Mqty").Value), 2)
                            mRow = mRow + 1
                        End If
                        ' The main price is the bin row's summed amount divided by its summed main
                        ' quantity. An amount of 250 over a quantity of 4 gives 62.5, which is
                        ' passed to Val2Str with 2.
                        If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
                            TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value / rsCust.Fields("Mqty").Value), 2)
                            mRow = mRow + 1
                        End If
                        ' Alternate and sub unit names are checked for NULL, which the lookup
                        ' returns when the item's master row names no matching unit.
                        If ReportFilters.Item(10) = "Y" Then
                            TmpArr(mRow) = If(IsDBNull(rsCust.Fields("Aunit").Value), "", rsCust.Fields("Aunit").Value)
                            mRow = mRow + 1
                            TmpArr(mRow) = Qty2Str(rsCust.Fields("Aqty").Value, InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Aqty").Value), 2)
                            mRow = mRow + 1
                        End If
                        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
                            TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value / rsCust.Fields("Aqty").Value), 2)
                            mRow = mRow + 1
                        End If
                        ' The sub quantity pair and sub price follow the same pattern as the
                        ' alternate ones, each dividing the same amount, so all three prices in a
                        ' row describe one amount in three units.
                        If ReportFilters.Item(11) = "Y" Then
                            TmpArr(mRow) = If(IsDBNull(rsCust.Fields("Sunit").Value), "", rsCust.Fields("Sunit").Value)
                            mRow = mRow + 1
                            TmpArr(mRow) = Qty2Str(rsCust.Fields("Sqty").Value, InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Sqty").Value), 2)
                            mRow = mRow + 1
                        End If
                        If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
                            TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value / rsCust.Fields("Sqty").Value), 2)
                            mRow = mRow + 1
                        End If
                        ' The value cell is the summed amount, and its footer slot is the highest
                        ' index the row uses.
                        If ReportFilters.Item(12) = "Y" Then
                            TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                                Throw_Total_Footer(mRow) = 0
                            End If
                            Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Amt").Value), 2)
                            mRow = mRow + 1
                        End If
                        ' The item is built from all 15 slots of TmpArr, and cells beyond the last
                        ' column are simply not displayed.
                        lvItem = New ListViewItem(TmpArr)
                        ' The Tag rebuilds a filter list for a drill-down. After the name
                        ' BinWiseItemWise2 come filters 0 to 13 in order, except that the bin
                        ' scope becomes ONE, the Under MC name a blank and the bin name this row's
                        ' BinName. Opening the row therefore narrows to this bin while keeping the
                        ' item scope and display flags.
                        lvItem.Tag = "BinWiseItemWise2" & ";" & (ReportFilters.Item(0)) & ";" & (ReportFilters.Item(1)) & ";" & (ReportFilters.Item(2)) & ";" & (ReportFilters.Item(3)) & ";" & "ONE" & ";" & " " & ";" & rsCust.Fields("BinName").Value & ";" & (ReportFilters.Item(7)) & ";" & (ReportFilters.Item(8)) & ";" & (ReportFilters.Item(9)) & ";" & (ReportFilters.Item(10)) & ";" & (ReportFilters.Item(11)) & ";" & (ReportFilters.Item(12)) & ";" & (ReportFilters.Item(13)) & ";"
                        MastList.Items.Add(lvItem)

                        ' With flag 13, a second query runs for each bin row shown and lists that
                        ' location and bin's items directly beneath it. The number of queries
                        ' therefore grows with the number of bin rows.
                        If ReportFilters.Item(13) = "Y" Then
                            Dim mItemQry As String = "select * from (select mastercode"
                            mItemQry = mItemQry & ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode) as IName"
                            mItemQry = mItemQry & ",(select sum(v4) from masteropnitem as m where m.mastercode1=masterbinitem.mastercode)as opnamt"

                            mItemQry = mItemQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
                            mItemQry = mItemQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
                            mItemQry = mItemQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"

                            ' The item sums come from a plain GROUP BY on mastercode over rows
                            ' already narrowed to this location and bin, so no correlated subquery
                            ' is needed here.
                            mItemQry = mItemQry & ",sum(v1) as IMqty,sum(v2) as IAqty,sum(v3) as ISqty,"
                            mItemQry = mItemQry & "sum(v6) as IVqty"
                            ' The WHERE clause repeats the outer query's voucher exclusions and
                            ' type 6 item check. There is no type 130 check because the bin code
                            ' is fixed two lines below.
                            mItemQry = mItemQry & " from masterbinitem where " & vchtypeall & " and mastercode in(select code from master1 as m where m.mastertype=6) and vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                            mItemQry = mItemQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                            ' The current record's location and bin codes are concatenated into
                            ' the SQL as numbers, tying the list to the exact pair the bin row
                            ' summed. The unit names the outer query also groups by are not part
                            ' of the key, so every row of one pair lists all of that pair's items.
                            mItemQry = mItemQry & " and mastercode1=" & rsCust.Fields("mastercode1").Value & " and mastercode2=" & rsCust.Fields("mastercode2").Value & " "
                            ' The item scope is applied again so the item lines cover the same
                            ' items that were counted into the bin row above.
                            If ReportFilters.Item(1) = "ALL" Then
                                mItemQry = mItemQry & ""
                            ElseIf ReportFilters.Item(1) = "GROUP" Then
                                mItemQry = mItemQry & " and  mastercode in (select code from master1 where parentgrp in (" & FindLeafNode(ReportFilters.Item(2)) & "-1))"
                            ElseIf ReportFilters.Item(1) = "ONE" Then
                                mItemQry = mItemQry & " and mastercode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 6, 0) & " "
                            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                                mItemQry = mItemQry & " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
                            ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                                mItemQry = mItemQry & " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 121, 0) & ")"
                            End If
                            mItemQry = mItemQry & " group by mastercode"
                            mItemQry = mItemQry & " ) as v order by Iname"
                            Dim rsItem As New ADODB.Recordset
                            rsItem = QueryExecutor.RunSqlQueryReturn(mItemQry, 1)
                            While rsItem.EOF = False
                                ' Clearing again matters because the bin row just added left its
                                ' cells in TmpArr.
                                TmpArr(0) = ""
                                TmpArr(1) = ""
                                TmpArr(2) = ""
                                TmpArr(3) = ""
                                TmpArr(4) = ""
                                TmpArr(5) = ""
                                TmpArr(6) = ""
                                TmpArr(7) = ""
                                TmpArr(8) = ""
                                TmpArr(9) = ""
                                TmpArr(10) = ""
                                TmpArr(11) = ""
                                TmpArr(12) = ""
                                TmpArr(13) = ""
                                ' Item rows start at cell 0 because the item name takes the bin
                                ' name's place.
                                mRow = 0
                                ' ItemBinCosting receives the item code, this record's location
                                ' code, the as-on date text and its bin code. Its result, not the
                                ' summed v6 amount, becomes the item line's value and the basis of
                                ' its prices.
                                PreviousOpnPrice = MasterData.ItemBinCosting(rsItem.Fields("mastercode").Value, rsCust.Fields("mastercode1").Value, ReportFilters.Item(0), 0, rsCust.Fields("mastercode2").Value, 0)
                                ' Without filter 7 this branch skips item rows whose main
                                ' quantity is zero.
                                If rsItem.Fields("IMqty").Value <> 0 Or ReportFilters.Item(7) = "Y" Then
                                    TmpArr(mRow) = rsItem.Fields("IName").Value
                                    mRow = mRow + 1
                                    ' The location cell is left blank on item lines because the
                                    ' bin row above already shows it.
                                    If ReportFilters.Item(8) = "Y" Then
                                        TmpArr(mRow) = ""
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(9) = "Y" Then
                                        TmpArr(mRow) = rsItem.Fields("IMunit").Value
                                        mRow = mRow + 1
                                        TmpArr(mRow) = Qty2Str(rsItem.Fields("IMqty").Value, InventorySettings.QtyDecimal)
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
                                        ' Item prices divide the costing result by each quantity.
                                        ' For example, a cost of 300 over a main quantity of 12
                                        ' gives 25.
                                        TmpArr(mRow) = Val2Str(CDbl(PreviousOpnPrice / rsItem.Fields("IMqty").Value), 2)
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(10) = "Y" Then
                                        TmpArr(mRow) = If(IsDBNull(rsItem.Fields("IAunit").Value), "", rsItem.Fields("IAunit").Value)
                                        mRow = mRow + 1
                                        TmpArr(mRow) = Qty2Str(rsItem.Fields("IAqty").Value, InventorySettings.AltQtyDecimal)
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
                                        TmpArr(mRow) = Val2Str(CDbl(PreviousOpnPrice / rsItem.Fields("IAqty").Value), 2)
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(11) = "Y" Then
                                        TmpArr(mRow) = If(IsDBNull(rsItem.Fields("ISunit").Value), "", rsItem.Fields("ISunit").Value)
                                        mRow = mRow + 1
                                        TmpArr(mRow) = Qty2Str(rsItem.Fields("ISqty").Value, InventorySettings.SubUnitDecimal)
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
                                        TmpArr(mRow) = Val2Str(CDbl(PreviousOpnPrice / rsItem.Fields("ISqty").Value), 2)
                                        mRow = mRow + 1
                                    End If
                                    If ReportFilters.Item(12) = "Y" Then
                                        ' The item value is formatted with the currency decimal
                                        ' places setting, whereas bin rows format their value with
                                        ' 2.
                                        TmpArr(mRow) = Val2Str(PreviousOpnPrice, DefaultInfoSettings.CurrencyDecimalPlace)
                                        mRow = mRow + 1
                                    End If
                                    lvItem = New ListViewItem(TmpArr)
                                    ' Item lines are drawn in Chocolate to set them apart from the
                                    ' bin rows, which keep the default color.
                                    lvItem.ForeColor = Color.Chocolate
                                    ' This Tag targets a stock ledger view. After its name come
                                    ' HeadAmt(""), the as-on date, the item name, bin scope
                                    ' filters 4 to 6 and flags 8 to 12. It carries the report's
                                    ' original bin filter, not this row's bin.
                                    lvItem.Tag = "StockLedgerBinWiseItem" & ";" & HeadAmt("") & ";" & (ReportFilters.Item(0)) & ";" & (rsItem.Fields("IName").Value) & ";" & (ReportFilters.Item(4)) & ";" & (ReportFilters.Item(5)) & ";" & (ReportFilters.Item(6)) & ";" & (ReportFilters.Item(8)) & ";" & (ReportFilters.Item(9)) & ";" & (ReportFilters.Item(10)) & ";" & (ReportFilters.Item(11)) & ";" & (ReportFilters.Item(12)) & ";"
                                    MastList.Items.Add(lvItem)
                                End If
                                rsItem.MoveNext()
                            End While
                            ' Each item recordset is closed before the loop moves on to the next
                            ' bin record.
                            rsItem.Close()
                        End If
                    End If
                Else
                    ' Reached only when flag 7 is set and the main, alternate and sub sums are all
                    ' zero. The row gets the same layout and footer handling as in the first
                    ' branch, so with flag 7 every record of the query appears in the grid unless
                    ' the load is aborted.
                    If IsDBNull(rsCust.Fields("BinName").Value) Then
                        TmpArr(0) = ""
                    Else
                        TmpArr(0) = rsCust.Fields("BinName").Value
                    End If
                    ' mRow is still 1 from the assignment before the branch, so this layout
                    ' matches the first branch cell for cell.
                    If ReportFilters.Item(8) = "Y" Then
                        If IsDBNull(rsCust.Fields("MCName").Value) Then
                            TmpArr(mRow) = ""
                            mRow = mRow + 1
                        Else
                            TmpArr(mRow) = rsCust.Fields("MCName").Value
                            mRow = mRow + 1
                        End If
                    End If
                    ' Adding these zero quantities leaves the totals unchanged but still seeds any
                    ' blank footer slot with 0.
                    If ReportFilters.Item(9) = "Y" Then
                        TmpArr(mRow) = rsCust.Fields("Munit").Value
                        mRow = mRow + 1
                        TmpArr(mRow) = Qty2Str(rsCust.Fields("Mqty").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Mqty").Value), 2)
                        mRow = mRow + 1
                    End If
                    If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
                        TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value / rsCust.Fields("Mqty").Value), 2)
                        mRow = mRow + 1
                    End If
                    If ReportFilters.Item(10) = "Y" Then
                        TmpArr(mRow) = If(IsDBNull(rsCust.Fields("Aunit").Value), "", rsCust.Fields("Aunit").Value)
                        mRow = mRow + 1
                        TmpArr(mRow) = Qty2Str(rsCust.Fields("Aqty").Value, InventorySettings.AltQtyDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Aqty").Value), 2)
                        mRow = mRow + 1
                    End If
                    If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
                        TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value / rsCust.Fields("Aqty").Value), 2)
                        mRow = mRow + 1
                    End If
                    If ReportFilters.Item(11) = "Y" Then
                        TmpArr(mRow) = If(IsDBNull(rsCust.Fields("Sunit").Value), "", rsCust.Fields("Sunit").Value)
                        mRow = mRow + 1
                        TmpArr(mRow) = Qty2Str(rsCust.Fields("Sqty").Value, InventorySettings.SubUnitDecimal)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Sqty").Value), 2)
                        mRow = mRow + 1
                    End If
                    If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
                        TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value / rsCust.Fields("Sqty").Value), 2)
                        mRow = mRow + 1
                    End If
                    If ReportFilters.Item(12) = "Y" Then
                        TmpArr(mRow) = Val2Str(CDbl(rsCust.Fields("Amt").Value), 2)
                        If Len(Trim(Throw_Total_Footer(mRow))) = 0 Then
                            Throw_Total_Footer(mRow) = 0
                        End If
                        Throw_Total_Footer(mRow) = Val2Str(CDbl(Throw_Total_Footer(mRow)) + CDbl(rsCust.Fields("Amt").Value), 2)
                        mRow = mRow + 1
                    End If
                    ' The Tag uses the same drill-down layout as in the first branch.
                    lvItem = New ListViewItem(TmpArr)
                    lvItem.Tag = "BinWiseItemWise2" & ";" & (ReportFilters.Item(0)) & ";" & (ReportFilters.Item(1)) & ";" & (ReportFilters.Item(2)) & ";" & (ReportFilters.Item(3)) & ";" & "ONE" & ";" & " " & ";" & rsCust.Fields("BinName").Value & ";" & (ReportFilters.Item(7)) & ";" & (ReportFilters.Item(8)) & ";" & (ReportFilters.Item(9)) & ";" & (ReportFilters.Item(10)) & ";" & (ReportFilters.Item(11)) & ";" & (ReportFilters.Item(12)) & ";" & (ReportFilters.Item(13)) & ";"
                    MastList.Items.Add(lvItem)

                    ' Items under a zero-quantity bin row are listed the same way. The only
                    ' difference is that the loop below applies no check on the item's main
                    ' quantity.
                    If ReportFilters.Item(13) = "Y" Then
                        Dim mItemQry As String = "select * from (select mastercode"
                        mItemQry = mItemQry & ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode) as IName"
                        mItemQry = mItemQry & ",(select sum(v4) from masteropnitem as m where m.mastercode1=masterbinitem.mastercode)as opnamt"

                        mItemQry = mItemQry & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
                        mItemQry = mItemQry & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
                        mItemQry = mItemQry & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"

                        mItemQry = mItemQry & ",sum(v1) as IMqty,sum(v2) as IAqty,sum(v3) as ISqty,"
                        mItemQry = mItemQry & "sum(v6) as IVqty"
                        mItemQry = mItemQry & " from masterbinitem where " & vchtypeall & " and mastercode in(select code from master1 as m where m.mastertype=6) and vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and " & " vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & " vchtype in (9,2) " & " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
                        mItemQry = mItemQry & " and dated <=" & DateToSql(CDate(ReportFilters.Item(0)), 0, False) & ""
                        ' As in the first branch, the list is tied to this record's location and
                        ' bin codes.
                        mItemQry = mItemQry & " and mastercode1=" & rsCust.Fields("mastercode1").Value & " and mastercode2=" & rsCust.Fields("mastercode2").Value & " "
                        If ReportFilters.Item(1) = "ALL" Then
                            mItemQry = mItemQry & ""
                        ElseIf ReportFilters.Item(1) = "GROUP" Then
                            mItemQry = mItemQry & " and  mastercode in (select code from master1 where parentgrp in (" & FindLeafNode(ReportFilters.Item(2)) & "-1))"
                        ElseIf ReportFilters.Item(1) = "ONE" Then
                            mItemQry = mItemQry & " and mastercode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 6, 0) & " "
                        ElseIf ReportFilters.Item(1) = "SELECTED" Then
                            mItemQry = mItemQry & " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
                        ElseIf ReportFilters.Item(1) = "CATEGORY" Then
                            mItemQry = mItemQry & " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters.Item(3), 121, 0) & ")"
                        End If

                        mItemQry = mItemQry & " group by mastercode"
                        mItemQry = mItemQry & " ) as v order by Iname"
                        Dim rsItem As New ADODB.Recordset
                        rsItem = QueryExecutor.RunSqlQueryReturn(mItemQry, 1)
                        While rsItem.EOF = False
                            TmpArr(0) = ""
                            TmpArr(1) = ""
                            TmpArr(2) = ""
                            TmpArr(3) = ""
                            TmpArr(4) = ""
                            TmpArr(5) = ""
                            TmpArr(6) = ""
                            TmpArr(7) = ""
                            TmpArr(8) = ""
                            TmpArr(9) = ""
                            TmpArr(10) = ""
                            TmpArr(11) = ""
                            TmpArr(12) = ""
                            TmpArr(13) = ""
                            mRow = 0
                            ' The costing lookup runs for every item line, once per item for each
                            ' bin row it appears under.
                            PreviousOpnPrice = MasterData.ItemBinCosting(rsItem.Fields("mastercode").Value, rsCust.Fields("mastercode1").Value, ReportFilters.Item(0), 0, rsCust.Fields("mastercode2").Value, 0)
                            ' As the branch above does with filter 7, this loop writes every
                            ' item returned, including those with zero main quantity.
                            TmpArr(mRow) = rsItem.Fields("IName").Value
                            mRow = mRow + 1
                            If ReportFilters.Item(8) = "Y" Then
                                TmpArr(mRow) = ""
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(9) = "Y" Then
                                TmpArr(mRow) = rsItem.Fields("IMunit").Value
                                mRow = mRow + 1
                                TmpArr(mRow) = Qty2Str(rsItem.Fields("IMqty").Value, InventorySettings.QtyDecimal)
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(9) = "Y" And ReportFilters.Item(12) = "Y" Then
                                TmpArr(mRow) = Val2Str(CDbl(PreviousOpnPrice / rsItem.Fields("IMqty").Value), 2)
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(10) = "Y" Then
                                TmpArr(mRow) = If(IsDBNull(rsItem.Fields("IAunit").Value), "", rsItem.Fields("IAunit").Value)
                                mRow = mRow + 1
                                TmpArr(mRow) = Qty2Str(rsItem.Fields("IAqty").Value, InventorySettings.AltQtyDecimal)
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(10) = "Y" And ReportFilters.Item(12) = "Y" Then
                                TmpArr(mRow) = Val2Str(CDbl(PreviousOpnPrice / rsItem.Fields("IAqty").Value), 2)
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(11) = "Y" Then
                                TmpArr(mRow) = If(IsDBNull(rsItem.Fields("ISunit").Value), "", rsItem.Fields("ISunit").Value)
                                mRow = mRow + 1
                                TmpArr(mRow) = Qty2Str(rsItem.Fields("ISqty").Value, InventorySettings.SubUnitDecimal)
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(11) = "Y" And ReportFilters.Item(12) = "Y" Then
                                TmpArr(mRow) = Val2Str(CDbl(PreviousOpnPrice / rsItem.Fields("ISqty").Value), 2)
                                mRow = mRow + 1
                            End If
                            If ReportFilters.Item(12) = "Y" Then
                                TmpArr(mRow) = Val2Str(PreviousOpnPrice, DefaultInfoSettings.CurrencyDecimalPlace)
                                mRow = mRow + 1
                            End If
                            lvItem = New ListViewItem(TmpArr)
                            lvItem.ForeColor = Color.Chocolate
                            ' Same Tag layout as the item lines in the first branch.
                            lvItem.Tag = "StockLedgerBinWiseItem" & ";" & HeadAmt("") & ";" & (ReportFilters.Item(0)) & ";" & (rsItem.Fields("IName").Value) & ";" & (ReportFilters.Item(4)) & ";" & (ReportFilters.Item(5)) & ";" & (ReportFilters.Item(6)) & ";" & (ReportFilters.Item(8)) & ";" & (ReportFilters.Item(9)) & ";" & (ReportFilters.Item(10)) & ";" & (ReportFilters.Item(11)) & ";" & (ReportFilters.Item(12)) & ";"
                            MastList.Items.Add(lvItem)
                            rsItem.MoveNext()
                        End While
                        rsItem.Close()
                    End If
                End If
                rsCust.MoveNext()
            End While
            ' Closed both when the loop reaches the end and when it exits on the abort flag.
            rsCust.Close()
        End If
        ' These closing steps run on both paths, so after any call AppGlobals.reportAbort is True
        ' and the progress bar is hidden. DoEvents lets the form process pending messages before
        ' control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
    End Sub
#End Region

End Class
