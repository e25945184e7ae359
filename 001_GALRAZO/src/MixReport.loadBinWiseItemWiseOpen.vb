' Builds a bin-wise, item-wise opening stock report in a ListView as of a chosen date. One SQL
' query sums quantity and value fields from masterbinitem over rows dated before that date,
' grouping them per bin (mastercode2) and mastercode1. Each group with a non-zero main quantity
' becomes a parent row, and its quantity and value cells also add into a footer totals array
' indexed by column. When ReportFilters(13) is "Y", a second query for each parent row lists the
' items in that group, valued through MasterData.ItemBinCosting. ReportFilters is read by position
' throughout: 0 is the date, 1 to 3 the item filter, 4 to 6 the bin filter, 8 to 12 the optional
' column flags and 13 the item breakdown, and these positions are written back into each row's
' Tag.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Management
Imports System.Windows.Forms.ListView
Imports System.Drawing.Printing
Partial Public Class MixReport
    ''' <summary>
    ''' Works as a start/stop toggle. When RefreshReport is checked and ReportReload is already
    ''' True, the call only raises the abort flags and hides the progress bar. Otherwise it sets
    ''' ReportReload to True and rebuilds the whole report. Filter slots are compared against
    ''' literals such as "Y", "ALL", "GROUP", "ONE", "SELECTED", "CATEGORY" and "Under MC", so any
    ''' other value adds no header text and no SQL condition for that slot. Throw_Total_Footer is
    ''' updated in place, with each slot matching a column index.
    ''' </summary>
    Public Sub loadBinWiseItemWiseOpen(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts records for the progress bar. It is a separate variable from
        ' AppGlobals.tmpentercnt, which this method only sets to True on exit.
        Dim tmpentercnt As Long
        ' Settings snapshot. Only the job-work transfer quantity setting is read from it, to
        ' choose which vchtype values the queries exclude.
        Dim vGeneral As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' A second call while a load is marked as started (ReportReload True), with the refresh
        ' box checked, requests a stop instead of a reload.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process the hidden progress bar before control moves on to
            ' the shared exit steps.
            Application.DoEvents()
        Else
            ' Marks a load as started, so the next call with RefreshReport checked takes the stop
            ' branch above.
            ReportReload = True
            LableHading.Text = "Bin Wise Item Wise Stock"
            ' Items and columns are both cleared because the column set built below depends on the
            ' current flags and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' pLabel_Head receives the header and footer labels and the footer totals array before
            ' any header text or running total is written here.
            pLabel_Head(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Costing date for item rows is one day before the report date. For example, a report
            ' date on the 10th gives the 9th, which is later passed to ItemBinCosting.
            Dim DTSTD As Date = DateAdd(DateInterval.Day, -1, ReportFilters(0))
            ' Column order here must match the order in which the row loop fills Lst through
            ' complen: bin or item name, optional location, each enabled unit/quantity pair with
            ' its optional price, and value last.
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Bin Name/Item Name", 200, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Bin No", 200, HorizontalAlignment.Left)
            End If
            ' Flag 8 adds the Location column. It also changes how the summing subqueries match
            ' mastercode1, and it adds the MC name cell to each row.
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Location", 200, HorizontalAlignment.Left)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Total Bin Qty.", 150, HorizontalAlignment.Right)
            End If
            ' Price columns appear only when both the quantity flag and value flag 12 are set.
            ' Each price cell is a value divided by that quantity.
            If ReportFilters(9) = "Y" And ReportFilters(12) = "Y" Then MastList.Columns.Add("Main Price", 150, HorizontalAlignment.Right)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(10) = "Y" And ReportFilters(12) = "Y" Then MastList.Columns.Add("Alt. Price", 150, HorizontalAlignment.Right)
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Unit", 70, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then MastList.Columns.Add("Sub Price", 150, HorizontalAlignment.Right)
            ' Value always comes last. With flags 8, 9 and 12 set, the columns are Bin, Location,
            ' Unit, Total Bin Qty., Main Price and Value, at indexes 0 to 5.
            If ReportFilters(12) = "Y" Then MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            pLabel_Head(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Item-filter header. ReportFilters(3) holds the item name in ONE mode and the
            ' category name in CATEGORY mode, and the SQL filters below read it the same way.
            If ReportFilters(1) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(3)
            End If


            ' Bin-filter header. ReportFilters(5) names the Under MC master and ReportFilters(6)
            ' the single bin, and the same two slots feed MasterName2Code in the SQL below.
            If ReportFilters(4) = "ALL" Then
                Lbl_Header4.Text = "All Bin"
            ElseIf ReportFilters(4) = "Under MC" Then
                Lbl_Header4.Text = "Under MC : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ONE" Then
                Lbl_Header4.Text = "Bin Name : " & ReportFilters(6)
            End If
            ' Header date follows the company date type: GetDateText is used for englishDate, and
            ' a plain dd-MM-yyyy format is used otherwise.
            If AppGlobals.Comp_CompanyDateType = englishDate Then
                Lbl_Header5.Text = "Report Date As On : " & GetDateText(CDate(ReportFilters(0)))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")
            End If
            ' Row buffer with 15 slots. At most 12 columns can be enabled (name, location, three
            ' per quantity kind, value), so clearing slots 0 to 13 for each row covers every
            ' column index.
            Dim Lst(14) As String

            ' Called once every column has been added, so it works on the final column set for
            ' this flag combination.
            Call fillcolumnwidth("BinWiseItemWiseOpen", MastList)

            Dim query As String
            ' ReportFilters(0) is compared as text with the financial-year start formatted
            ' dd-MM-yyyy, so the filter date must arrive in that exact format to match. On the
            ' year-start date, "and vchtype=0" limits every sum to vchtype 0 rows. On any other
            ' date, all vchtypes outside the list count.
            If (ReportFilters(0)) <> Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then
                ' With job-work transfer quantity enabled, 39 is dropped from the exclusion list,
                ' so vchtype 39 rows count toward stock.
                If vGeneral.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    query = "vchtype not in(12,13,26,27,30,31,32,36)"
                Else
                    query = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                End If
            Else
                If vGeneral.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    query = "vchtype not in(12,13,26,27,30,31,32,36) and vchtype=0"
                Else
                    query = "vchtype not in(12,13,26,27,30,31,32,39,36) and vchtype=0"
                End If
            End If

            Dim stk_qry As String
            ' Two-level query. The inner select yields one row per mastercode1, bin and item, with
            ' correlated subqueries summing v1, v2, v3 and v6 before the report date. The outer
            ' select sums those per bin and mastercode1 and keeps the names and units.
            stk_qry = "select mastercode1,mastercode2,Binname,mcname,sum(mqty1) as mqty,sum(aqty1) as aqty,sum(sqty1) as sqty,munit,aunit,sunit,sum(amt1) as amt from (select mastercode1,mastercode2"
            ' Bin name is looked up in master1 from mastercode2, and MCName from mastercode1.
            stk_qry += ",(select name from master1 as m3 where m3.code=masterbinitem.mastercode2) as BinName"
            stk_qry += ",(select name from master1 as m2 where m2.code=masterbinitem.mastercode1) as MCName"
            Dim rsStk As ADODB.Recordset
            ' The six branches differ only in how the correlated sums match mastercode1 and
            ' mastercode2. All four sums in a branch use the same match and the same vchtype and
            ' tran2 exclusions as the outer where clause.
            If ReportFilters(4) = "ALL" Then
                ' Location on: every sum matches bin, mastercode1 and item from the current row,
                ' so it totals exactly that group's qualifying rows.
                If ReportFilters(8) = "Y" Then
                    stk_qry += ",(select sum(v1) from masterbinitem as m4 where m4." & query & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m4.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += ") as Mqty1"
                    stk_qry += ",(select sum(v2) from masterbinitem as m5 where m5." & query & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m5.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "   ) as Aqty1"
                    stk_qry += ",(select sum(v3) from masterbinitem as m6 where m6." & query & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m6.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "  ) as Sqty1"
                    ' Unit names: the item's own master1 row (mastertype 6) holds unit codes in
                    ' v1, v4 and v8, and each code is resolved back to a name in master1.
                    stk_qry += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    stk_qry += ",(select sum(v6) from masterbinitem as m7 where m7." & query & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and  m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m7.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += ") as Amt1"
                Else
                    stk_qry += ",(select sum(v1) from masterbinitem as m4 where m4." & query & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m4.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "   ) as Mqty1"
                    stk_qry += ",(select sum(v2) from masterbinitem as m5 where m5." & query & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m5.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += " ) as Aqty1"
                    stk_qry += ",(select sum(v3) from masterbinitem as m6 where m6." & query & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m6.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += " ) as Sqty1"
                    stk_qry += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    stk_qry += ",(select sum(v6) from masterbinitem as m7 where m7." & query & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m7.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += ") as Amt1"
                End If
            ElseIf ReportFilters(4) = "Under MC" Then
                ' Under MC with location: mastercode1 in each sum is fixed to the code
                ' MasterName2Code returns for ReportFilters(5). This is the same code the outer
                ' filter applies further down.
                If ReportFilters(8) = "Y" Then
                    stk_qry += ",(select sum(v1) from masterbinitem as m4 where m4." & query & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=" & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and m4.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m4.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += " ) as Mqty1"
                    stk_qry += ",(select sum(v2) from masterbinitem as m5 where m5." & query & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1= " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and m5.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m5.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "   ) as Aqty1"
                    stk_qry += ",(select sum(v3) from masterbinitem as m6 where m6." & query & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and m6.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m6.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "    ) as Sqty1"
                    stk_qry += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    stk_qry += ",(select sum(v6) from masterbinitem as m7 where m7." & query & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " and m7.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m7.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "   ) as Amt1"
                Else
                    ' Under MC without location: the sums match bin, mastercode1 and item from the
                    ' current row. The outer mastercode1 filter alone limits the result to the
                    ' chosen MC.
                    stk_qry += ",(select sum(v1) from masterbinitem as m4 where m4." & query & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m4.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += "  ) as Mqty1"
                    stk_qry += ",(select sum(v2) from masterbinitem as m5 where m5." & query & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m5.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "  ) as Aqty1"
                    stk_qry += ",(select sum(v3) from masterbinitem as m6 where m6." & query & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m6.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += " ) as Sqty1"
                    stk_qry += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    stk_qry += ",(select sum(v6) from masterbinitem as m7 where m7." & query & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m7.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += " ) as Amt1"
                End If
            ElseIf ReportFilters(4) = "ONE" Then
                If ReportFilters(8) = "Y" Then
                    ' Single bin with location: mastercode2 in each sum is fixed to the code for
                    ' ReportFilters(6), matching the outer bin filter. mastercode1 and item still
                    ' come from the current row.
                    stk_qry += ",(select sum(v1) from masterbinitem as m4 where m4." & query & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and m4.mastercode1=masterbinitem.mastercode1 and m4.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m4.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += " ) as Mqty1"
                    stk_qry += ",(select sum(v2) from masterbinitem as m5 where m5." & query & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and m5.mastercode1=masterbinitem.mastercode1 and m5.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m5.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += " ) as Aqty1"
                    stk_qry += ",(select sum(v3) from masterbinitem as m6 where m6." & query & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and  m6.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and m6.mastercode1=masterbinitem.mastercode1 and m6.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m6.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += " ) as Sqty1"
                    stk_qry += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    stk_qry += ",(select sum(v6) from masterbinitem as m7 where m7." & query & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " and m7.mastercode1=masterbinitem.mastercode1 and m7.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m7.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "   ) as Amt1"
                Else
                    ' Single bin without location: the sums match bin and item only, as in the ALL
                    ' branch without location.
                    stk_qry += ",(select sum(v1) from masterbinitem as m4 where m4." & query & " and m4.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m4.mastercode2=masterbinitem.mastercode2 and m4.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m4.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += "  ) as Mqty1"
                    stk_qry += ",(select sum(v2) from masterbinitem as m5 where m5." & query & " and m5.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m5.mastercode2=masterbinitem.mastercode2 and m5.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m5.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += " ) as Aqty1"
                    stk_qry += ",(select sum(v3) from masterbinitem as m6 where m6." & query & " and m6.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m6.mastercode2=masterbinitem.mastercode2 and m6.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m6.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "
                    stk_qry += " ) as Sqty1"
                    stk_qry += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Munit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Aunit"
                    stk_qry += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as Sunit"
                    stk_qry += ",(select sum(v6) from masterbinitem as m7 where m7." & query & " and m7.vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) and m7.mastercode2=masterbinitem.mastercode2 and m7.mastercode=masterbinitem.mastercode "
                    stk_qry += " and m7.dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & ""
                    stk_qry += "  ) as Amt1"
                End If
            End If
            ' Outer filter repeats the subquery conditions, so only groups with at least one
            ' qualifying row before the report date appear.
            stk_qry += " from masterbinitem where " & query & " and vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1)  "
            ' Strict less-than: rows dated on the report date itself are not counted.
            stk_qry += " and dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "

            If ReportFilters(1) = "ALL" Then
                stk_qry += "" & ""
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The IN list is pGroupWithSub's text followed by -1. That text must therefore end
                ' with a comma or be empty, otherwise the -1 joins onto the last code.
                stk_qry += " and  mastercode in (select code from master1 where parentgrp in (" & pGroupWithSub((ReportFilters(2))) & "-1))"
            ElseIf ReportFilters(1) = "ONE" Then
                ' MasterName2Code turns the name into a code. The second argument values used here
                ' (6, 121, 11, 130) are repeated in the item-row query, and the two must stay
                ' identical for item rows to match their parent.
                stk_qry += " and mastercode = " & MasterData.MasterName2Code(ReportFilters(3), 6, 0) & " "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem must already hold a non-empty, comma-separated list of item
                ' codes. An empty value leaves the IN list empty and the SQL invalid.
                stk_qry += " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                ' Category mode keeps items whose mastercode appears in mastercategory under the
                ' chosen category code.
                stk_qry += " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(3), 121, 0) & ")"
            End If

            If ReportFilters(4) = "ALL" Then
                stk_qry += "" & ""
            ElseIf ReportFilters(4) = "Under MC" Then
                stk_qry += " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
            ElseIf ReportFilters(4) = "ONE" Then
                stk_qry += " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
            End If
            ' Inner grouping is per mastercode1, bin and item. The correlated sums are constant
            ' within each group, so the outer sum adds one figure per item.
            stk_qry += " group by mastercode1,mastercode2,mastercode"
            ' Outer grouping drops the item, giving one row per bin and mastercode1. Rows are
            ' sorted by bin name, then MC name, and this is the display order.
            stk_qry += " ) as v group by mastercode1,mastercode2,Binname,mcname,munit,aunit,sunit  order by BinName,MCName"

            rsStk = New ADODB.Recordset
            ' The recordset returned by RunSqlQueryReturn replaces the one just created. Its
            ' RecordCount drives the progress percentage.
            rsStk = QueryExecutor.RunSqlQueryReturn(stk_qry, 1)
            ' Starts at 1 so the first record shows its own share. For example, with 8 records
            ' progress reads 12, 25, and so on up to 100.
            tmpentercnt = 1
            Dim complen As Integer = 0
            Dim lstg As Long = -1
            Dim mstg As Long = -1
            Dim fullstg As Long = -1
            Dim QtyTot As Double = 0
            ' Holds each item row's cost from ItemBinCosting and is reused for that row's price
            ' and value cells.
            Dim Est As Double = 0
            While rsStk.EOF <> True
                ' reportAbort must be False on entry, or no row is added. This method only ever
                ' sets it to True: in the stop branch and again at exit.
                If AppGlobals.reportAbort = True Then Exit While
                ' Progress measures groups read rather than rows shown, since zero-quantity groups
                ' also advance the counter.
                PrgressBar.Value = CInt((tmpentercnt / rsStk.RecordCount) * 100)
                tmpentercnt += 1
                Lst(0) = ""
                Lst(1) = ""
                Lst(2) = ""
                Lst(3) = ""
                Lst(4) = ""
                Lst(5) = ""
                Lst(6) = ""
                Lst(7) = ""
                Lst(8) = ""
                Lst(9) = ""
                Lst(10) = ""
                Lst(11) = ""
                Lst(12) = ""
                Lst(13) = ""
                ' Index 0 is reserved for the bin name, so optional cells start at 1. complen
                ' always points to the next free cell and must advance exactly like the column
                ' list built above.
                complen = 1

                ' A group whose main quantity sums to zero is skipped together with its item rows.
                If rsStk.Fields("Mqty").Value <> 0 Then
                    If IsDBNull(rsStk.Fields("BinName").Value) = True Then
                        Lst(0) = ""
                    Else
                        Lst(0) = rsStk.Fields("BinName").Value
                    End If
                    ' The MC name cell (blank when null) is written only when the Location column
                    ' exists, which keeps later cells aligned with their headers.
                    If ReportFilters(8) = "Y" Then
                        If IsDBNull(rsStk.Fields("MCName").Value) = True Then
                            Lst(complen) = ""
                            complen += 1
                        Else
                            Lst(complen) = rsStk.Fields("MCName").Value
                            complen += 1
                        End If
                    End If


                    If ReportFilters(9) = "Y" Then
                        Lst(complen) = rsStk.Fields("Munit").Value
                        complen += 1
                        ' The footer slot with the same index as this cell keeps a running total.
                        ' A blank slot is first set to 0 so CDbl can read it. For example, two
                        ' bins with 10 and 5.5 leave 15.5 in that slot.
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Mqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(complen))) = 0 Then Throw_Total_Footer(complen) = 0
                        Throw_Total_Footer(complen) = Rounded_Value(CDbl(Throw_Total_Footer(complen)) + CDbl(rsStk.Fields("Mqty").Value), 2)
                        complen += 1
                    End If
                    If ReportFilters(9) = "Y" And ReportFilters(12) = "Y" Then
                        ' Main price is the group's summed value divided by its summed main
                        ' quantity. For example, Amt 1200 over Mqty 40 gives 30.
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Amt").Value / rsStk.Fields("Mqty").Value), 2)
                        complen += 1
                    End If

                    If ReportFilters(10) = "Y" Then
                        ' Alternate and sub unit names may be null and are shown blank. The main
                        ' unit is assigned directly from Munit.
                        Lst(complen) = If(IsDBNull(rsStk.Fields("Aunit").Value), "", CStr(rsStk.Fields("Aunit").Value))
                        complen += 1
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Aqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(complen))) = 0 Then Throw_Total_Footer(complen) = 0
                        Throw_Total_Footer(complen) = Rounded_Value(CDbl(Throw_Total_Footer(complen)) + CDbl(rsStk.Fields("Aqty").Value), 2)
                        complen += 1
                    End If
                    If ReportFilters(10) = "Y" And ReportFilters(12) = "Y" Then
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Amt").Value / rsStk.Fields("Aqty").Value), 2)
                        complen += 1
                    End If

                    If ReportFilters(11) = "Y" Then
                        Lst(complen) = If(IsDBNull(rsStk.Fields("Sunit").Value), "", CStr(rsStk.Fields("Sunit").Value))
                        complen += 1
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Sqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(complen))) = 0 Then Throw_Total_Footer(complen) = 0
                        Throw_Total_Footer(complen) = Rounded_Value(CDbl(Throw_Total_Footer(complen)) + CDbl(rsStk.Fields("Sqty").Value), 2)
                        complen += 1
                    End If
                    If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Amt").Value / rsStk.Fields("Sqty").Value), 2)
                        complen += 1
                    End If
                    If ReportFilters(12) = "Y" Then
                        ' Value cell is rounded to two places and added to its footer slot like
                        ' the quantities. Price cells never feed the footer.
                        Lst(complen) = Rounded_Value(CDbl(rsStk.Fields("Amt").Value), 2)
                        If Len(Trim(Throw_Total_Footer(complen))) = 0 Then Throw_Total_Footer(complen) = 0
                        Throw_Total_Footer(complen) = Rounded_Value(CDbl(Throw_Total_Footer(complen)) + CDbl(rsStk.Fields("Amt").Value), 2)
                        complen += 1
                    End If
                    ' ListViewItem takes all 15 slots. Slots past the last enabled column stay as
                    ' empty strings.
                    Dim lvitem As New ListViewItem(Lst)
                    ' Tag repeats ReportFilters 0 to 3 and 7 to 13 in order. In bin-filter slots 4
                    ' to 6 it puts "ONE", a blank and this row's bin name, so the row carries a
                    ' single-bin copy of the current filters under the BinWiseItemWiseOpen2 key.
                    lvitem.Tag = "BinWiseItemWiseOpen2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "ONE" & ";" & " " & ";" & rsStk.Fields("BinName").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"

                    MastList.Items.Add(lvitem)
                    ' Item breakdown: one extra query per shown parent row lists the items behind
                    ' that bin and mastercode1 group.
                    If ReportFilters(13) = "Y" Then
                        Dim StkItem As String
                        ' Item query uses the same vchtype, tran2 and date conditions as the main
                        ' query. It is grouped per item and sorted by item name.
                        StkItem = "select * from (select mastercode"
                        StkItem += ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode) as IName"
                        StkItem += ",(select sum(v4) from masteropnitem as m where m.mastercode1=masterbinitem.mastercode)as opnamt"
                        StkItem += ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IMunit"
                        StkItem += ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as IAunit"
                        StkItem += ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=masterbinitem.mastercode and mastertype=6)) as ISunit"
                        StkItem += ",sum(v1) as IMqty,sum(v2) as IAqty,sum(v3) as ISqty,"
                        StkItem += "sum(v6) as IVqty"
                        StkItem += " from masterbinitem where " & query & " and vchcode not in(select vchcode from tran2 as t where t.rectype=16 and t.trantype=1) "
                        StkItem += " and dated < " & Save.DateFormat(CDate(ReportFilters(0)), 0, False) & " "

                        ' Restricts the item query to the parent record's mastercode1 and
                        ' mastercode2. These are read from rsStk, so this must run before
                        ' rsStk.MoveNext.
                        StkItem += "and mastercode1=" & rsStk.Fields("mastercode1").Value & " and mastercode2=" & rsStk.Fields("mastercode2").Value & " "
                        ' Repeats the main query's item filter, so item rows cover the same items
                        ' that make up the parent total.
                        If ReportFilters(1) = "ALL" Then
                            StkItem += "" & ""
                        ElseIf ReportFilters(1) = "GROUP" Then
                            StkItem += " and  mastercode in (select code from master1 where parentgrp in (" & pGroupWithSub((ReportFilters(2))) & "-1))"
                        ElseIf ReportFilters(1) = "ONE" Then
                            StkItem += " and mastercode = " & MasterData.MasterName2Code(ReportFilters(3), 6, 0) & " "
                        ElseIf ReportFilters(1) = "SELECTED" Then
                            StkItem += " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
                        ElseIf ReportFilters(1) = "CATEGORY" Then
                            StkItem += " and mastercode in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(3), 121, 0) & ")"
                        End If
                        StkItem += " group by mastercode"
                        StkItem += " ) as v order by Iname"
                        Dim rsstkItem As ADODB.Recordset
                        rsstkItem = New ADODB.Recordset
                        rsstkItem = QueryExecutor.RunSqlQueryReturn(StkItem, 1)
                        While rsstkItem.EOF <> True

                            ' Cells are cleared again because the parent row's values are still in
                            ' Lst.
                            Lst(0) = ""
                            Lst(1) = ""
                            Lst(2) = ""
                            Lst(3) = ""
                            Lst(4) = ""
                            Lst(5) = ""
                            Lst(6) = ""
                            Lst(7) = ""
                            Lst(8) = ""
                            Lst(9) = ""
                            Lst(10) = ""
                            Lst(11) = ""
                            Lst(12) = ""
                            Lst(13) = ""
                            ' Item rows start at 0 because the item name takes the first cell,
                            ' where the parent had the bin name.
                            complen = 0
                            ' Cost comes from ItemBinCosting for this item, the parent's
                            ' mastercode1 and its bin as of DTSTD, not from the query's summed v6.
                            ' DTSTD is formatted as dd-MM-yyyy and passed through getLongDate
                            ' before CDate.
                            Est = MasterData.ItemBinCosting(rsstkItem.Fields("mastercode").Value, rsStk.Fields("mastercode1").Value, CDate(MasterData.getLongDate(Format(DTSTD, "dd-MM-yyyy"))), 0, rsStk.Fields("mastercode2").Value, 0)
                            ' Items whose main quantity sums to zero get no row.
                            If rsstkItem.Fields("IMqty").Value <> 0 Then

                                Lst(complen) = rsstkItem.Fields("IName").Value
                                complen += 1
                                ' Location cell is left blank for items so their columns line up
                                ' with the parent row.
                                If ReportFilters(8) = "Y" Then
                                    Lst(complen) = ""
                                    complen += 1
                                End If

                                If ReportFilters(9) = "Y" Then
                                    Lst(complen) = rsstkItem.Fields("IMunit").Value
                                    complen += 1
                                    ' Item quantities are not added to Throw_Total_Footer, so the
                                    ' footer counts each bin group only once.
                                    Lst(complen) = Rounded_Value(CDbl(rsstkItem.Fields("IMqty").Value), 2)
                                    complen += 1
                                End If
                                If ReportFilters(9) = "Y" And ReportFilters(12) = "Y" Then
                                    ' Item price is Est over the item's quantity. For example, Est
                                    ' 500 over IMqty 20 gives 25.
                                    Lst(complen) = Rounded_Value(CDbl(Est / rsstkItem.Fields("IMqty").Value), 2)
                                    complen += 1
                                End If

                                If ReportFilters(10) = "Y" Then
                                    Lst(complen) = If(IsDBNull(rsstkItem.Fields("IAunit").Value), "", CStr(rsstkItem.Fields("IAunit").Value))
                                    complen += 1
                                    Lst(complen) = Rounded_Value(CDbl(rsstkItem.Fields("IAqty").Value), 2)
                                    complen += 1
                                End If
                                If ReportFilters(10) = "Y" And ReportFilters(12) = "Y" Then
                                    Lst(complen) = Rounded_Value(CDbl(Est / rsstkItem.Fields("IAqty").Value), 2)
                                    complen += 1
                                End If

                                If ReportFilters(11) = "Y" Then
                                    Lst(complen) = If(IsDBNull(rsstkItem.Fields("ISunit").Value), "", CStr(rsstkItem.Fields("ISunit").Value))
                                    complen += 1
                                    Lst(complen) = Rounded_Value(CDbl(rsstkItem.Fields("ISqty").Value), 2)
                                    complen += 1
                                End If
                                If ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then
                                    Lst(complen) = Rounded_Value(CDbl(Est / rsstkItem.Fields("ISqty").Value), 2)
                                    complen += 1
                                End If
                                If ReportFilters(12) = "Y" Then
                                    ' Item value is Est rounded to two places. It comes from
                                    ' ItemBinCosting, while the parent's value is the summed v6.
                                    Lst(complen) = Rounded_Value(Est, 2)
                                    complen += 1
                                End If

                                lvitem = New ListViewItem(Lst)
                                ' Chocolate text colour marks item rows beneath their bin row.
                                lvitem.ForeColor = Color.Chocolate
                                ' Tag starts with StockLedgerBinWiseItemOpen, followed by
                                ' getUserProperty(""), the date, this item's name, bin-filter
                                ' slots 4 to 6 and flags 8 to 12. The item name takes the place of
                                ' the item-filter slots.
                                lvitem.Tag = "StockLedgerBinWiseItemOpen" & ";" & getUserProperty("") & ";" & ReportFilters(0) & ";" & rsstkItem.Fields("IName").Value & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";"
                                MastList.Items.Add(lvitem)
                            End If
                            ' Advances the item recordset. The outer rsStk moves on only after
                            ' every item row of the current group has been added.
                            rsstkItem.MoveNext()
                        End While
                    End If
                End If
                ' Moves to the next bin group whether or not the current one produced a row.
                rsStk.MoveNext()
            End While
        End If
        ' Runs after both branches. It leaves reportAbort True and hides the progress bar whether
        ' the load finished, stopped early, or the call was only a stop request.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub
End Class
