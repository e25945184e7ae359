' Builds a stock-status report in a ListView with one row per item group, showing opening, inward,
' outward and closing figures over the date range held in ReportFilters. Each group can show main,
' alternate and sub units, and amounts are optional. The method first decides which unit blocks to
' show, then adds matching columns and fills the header labels. It then builds one SQL statement
' from three UNION ALL branches (closing balance, movement in range, opening balance) and rolls
' the result up per parent group. Each result row becomes a ListView row whose cells follow the
' column order, while Throw_Total_Footer keeps a running total per column under the same index.
' The ByRef ReportReload flag and the RefreshReport checkbox decide whether a call rebuilds the
' list or only clears the busy state.
#Region "Imports"
Imports System
Imports System.IO.StringWriter
Imports System.Data.OleDb
Imports System.Management
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Text
Imports Microsoft.VisualBasic

#End Region

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters positions read here: 0 is the group scope (ALL or GROUP) and 1 the group name.
    ''' 2 is the material center scope (ALL, ONE, GROUP or SELECTED), 3 the center group and 4 the
    ''' single center. 5 and 6 are the from and to dates. 7 is "Y" to add amount columns, 8 is "N"
    ''' to hide zero closing stock, 9 is "MOVED ONLY", and 10 is the unit choice (All, Main,
    ''' Alternate or Sub). The list, the labels, the footer array and ReportReload are all changed
    ''' in place.
    ''' </summary>
    Sub loadClosingStockGroupedDetail(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList _
                                      , ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                      , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label _
                                      , ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByRef NewMasterType As String)
        ' Used here only to turn names into codes for the SQL filters.
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        ' Supplies the AltUnit and SubUnit switches, QtyDecimal for quantity cells and
        ' StkValueMethod for choosing how amounts are valued.
        Dim StockConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' When RefreshReport is checked and ReportReload is already True, nothing is rebuilt: the
        ' existing rows stay and only the busy state is cleared, and the same four steps run again
        ' at the end of the method.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            Dim MainQty As Boolean = False
            Dim AltQty As Boolean = False
            Dim SubQty As Boolean = False
            ' Set before building, so the caller's flag is True on return and a later call with
            ' RefreshReport checked takes the branch above.
            ReportReload = True
            ' Only the ClosingStockGroupedDetail type honours the unit choice in
            ' ReportFilters(10); any other type is main unit only. Under "All", the alternate and
            ' sub units are added only when the inventory configuration enables them, so "All"
            ' with neither enabled behaves like "Main". An unrecognised value leaves all three
            ' flags False, which gives the unprefixed columns but row cells for the group name
            ' only.
            If NewMasterType = "ClosingStockGroupedDetail" Then
                LableHading.Text = "Stock Status Grouped Detail"
                If ReportFilters(10) = "All" Then
                    MainQty = True
                    If StockConfig.AltUnit = True Then AltQty = True
                    If StockConfig.SubUnit = True Then SubQty = True
                ElseIf ReportFilters(10) = "Main" Then
                    MainQty = True
                ElseIf ReportFilters(10) = "Alternate" Then
                    AltQty = True
                ElseIf ReportFilters(10) = "Sub" Then
                    SubQty = True
                End If
            Else
                LableHading.Text = "Consolidated Summary Item Group Wise"
                MainQty = True
            End If
            ' Rows and columns are both cleared, so the column set added below fully defines the
            ' grid for this run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before any header label is written below, so the texts set further down are the
            ' ones left on the labels.
            Call Mix001_ResetAllHeaderText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, _
             Lbl_Footer4, Throw_Total_Footer)

            Dim MaxColumn As Double = 0
            Dim IsAmt As Boolean = False

            ' Column 0 holds the group name. Every later column must sit at the same index at
            ' which the row loop writes its cell, so adding or reordering a column here needs the
            ' same change in the row loop.
            MastList.Columns.Add("Group Name", 100, HorizontalAlignment.Left)

            ' The unit-prefixed layout is used whenever the main unit is joined by the alternate
            ' or sub unit. A single unit gets the unprefixed opening, in, out and closing set.
            If MainQty = True And (SubQty = True Or AltQty = True) Then
                ' Each unit block is opening, in, out and closing quantity, each followed by its
                ' amount column when ReportFilters(7) is "Y". Example with main and alternate
                ' units and amounts on: main figures fill columns 1 to 8 and alternate figures
                ' columns 9 to 16, giving 17 columns including the group name.
                MastList.Columns.Add("Main Opn. Qty.", 90, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Main Opn. Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Qty. In", 70, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Main Amt. In", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Qty. Out", 90, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Main Amt. Out", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Cl. Qty.", 90, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Main Cl. Amt.", 120, HorizontalAlignment.Right)
                ' Inside this block the inner conditions repeat the outer test, so here the amount
                ' columns depend only on ReportFilters(7).
                If AltQty = True Then
                    MastList.Columns.Add("Alt Opn. Qty.", 90, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Alt Opn. Amt", 120, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt Qty. In", 70, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Alt Amt. In", 120, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt Qty. Out", 90, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Alt Amt. Out", 120, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Alt Cl. Qty.", 90, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Alt Cl. Amt.", 120, HorizontalAlignment.Right)
                    End If
                End If
                If SubQty = True Then
                    MastList.Columns.Add("Sub Opn. Qty.", 90, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Sub Opn. Amt", 120, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Qty. In", 70, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Sub Amt. In", 120, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Qty. Out", 90, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Sub Amt. Out", 120, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Sub Cl. Qty.", 90, HorizontalAlignment.Right)
                    If MainQty = True And (SubQty = True Or AltQty = True) Then
                        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Sub Cl. Amt.", 120, HorizontalAlignment.Right)
                    End If
                End If
            Else
                ' Used when only one unit is active. These columns carry whichever unit the row
                ' loop writes, so with only Alternate or only Sub selected they show that unit's
                ' figures under the unprefixed titles.
                MastList.Columns.Add("Opn. Qty.", 90, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Opn. Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty. In", 70, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Amt. In", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty. Out", 90, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Amt. Out", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Cl. Qty.", 90, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Cl. Amt.", 120, HorizontalAlignment.Right)
            End If

            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called after the columns exist and before any row is added.
            Call FillCategoryWiseMaster(NewMasterType, MastList)


            ' Row buffer reused for every result row: index 0 is the group name and indexes from 1
            ' follow the column order. With all three units and amounts on, the highest index
            ' written is 24, inside the 101 slots.
            Dim ArrFirstLine(100) As String
            Dim FirstItemName As String = ""
            Dim FirstOpeningQty, FirstOpeningAmt As Double
            FirstOpeningQty = 0
            FirstOpeningAmt = 0

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' English-date companies use Date_Format_MixReport; every other date type prints both
            ' dates as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = EnglishDateType Then
                Lbl_Header2.Text = "From : " & Date_Format_MixReport(CDate(ReportFilters(5))) & " To : " & Date_Format_MixReport(CDate(ReportFilters(6)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            ' Any other value in ReportFilters(0) leaves Lbl_Header4 unchanged here.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "Group : All Groups"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            End If
            ' Lbl_Header5 describes the material center scope from ReportFilters(2), naming the
            ' center from ReportFilters(4) or the center group from ReportFilters(3).
            If ReportFilters(2) = "ONE" Then
                Lbl_Header5.Text = "Material Center : " & ReportFilters(4)
            End If
            If ReportFilters(2) = "ALL" Then
                Lbl_Header5.Text = "All MC"
            End If
            If ReportFilters(2) = "GROUP" Then
                Lbl_Header5.Text = "Material Center Group : " & ReportFilters(3)
            End If
            If ReportFilters(2) = "SELECTED" Then Lbl_Header5.Text = "Selected MC"

            Dim DateUpto As Date = CDate(ReportFilters(6))

            Dim TempRec1 As New ADODB.Recordset

            ' TempStr is appended right after "mastercode2" in every branch of the query, so it
            ' must be a complete comparison. ALL keeps "mastercode2 = 0", ONE compares with a
            ' single code, and GROUP and SELECTED use an IN list.
            Dim TempStr As String = "= 0"
            Dim TempMasterCode As String = "  "
            If ReportFilters(2) = "ALL" Then
                TempStr = " = 0"
            ElseIf ReportFilters(2) = "ONE" Then
                ' MasterName2Code turns the center name in ReportFilters(4) into the code compared
                ' against; the same lookup builds TempMasterCode.
                TempStr = " = " & MasterService.MasterName2Code(ReportFilters(4), 11, 0)
                TempMasterCode = " and code = " & MasterService.MasterName2Code(ReportFilters(4), 11, 0)
            ElseIf ReportFilters(2) = "GROUP" Then
                ' GetAllChildNew must return a comma-separated list of codes, because its result
                ' goes inside IN ( ... ) as it is.
                TempStr = " in (  " & GetAllChildNew(ReportFilters(3)) & " )"
                TempMasterCode = " and  code in (" & GetAllChildNew(ReportFilters(3)) & " )"
            ElseIf ReportFilters(2) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC must already hold a comma-separated list of location
                ' codes when SELECTED is chosen.
                TempStr = " in (" & AppGlobals.TempSelectedMC & ")"
                TempMasterCode = " and  code in (" & AppGlobals.TempSelectedMC & " )"
            End If

            Dim _TempGrpQry As String = " "
            If ReportFilters(0) = "GROUP" Then
                ' With a group scope, items are limited to those whose parentgrp equals the code
                ' for the name in ReportFilters(1). Only direct children of that group match. The
                ' clause is appended to all three branches.
                _TempGrpQry = "  and m1.code in ( select code from master1 where parentgrp =  " & MasterService.MasterName2Code(ReportFilters(1), 5, 0) & " )"
            End If

            Dim IsAmtPresent As Boolean = False

            ' Amount columns are added to the SQL only when this is True, so every read of an
            ' amount field below is guarded by the same check.
            If ReportFilters(7) = "Y" Then IsAmtPresent = True

            Dim SQL As String
            ' The statement is a UNION ALL of three per-item shapes that share one column list.
            ' Branch one fills only closing (Bal) values, branch two only in and out movement, and
            ' branch three only opening (op) values, with zeros elsewhere. The outer query vvk
            ' sums these per parent group, so each group row combines all three.
            SQL = " select * from ("

            ' The outer aggregate renames the branch columns to the names the row loop reads:
            ' OpeningAmt, inamt_1, Outamt_1, Balamt_2, opqty, inqty_1, Outqty_1, BalQty_2, and
            ' their Alt and Sub counterparts.
            SQL = SQL & "  select parentgrp,(select name from master1 where code = vvk.parentgrp ) as parentname"

            If IsAmtPresent = True Then
                SQL = SQL & " ,sum(Balamt_1 )  as    Balamt_2,sum(OpAmt) as OpeningAmt,sum(InAmt1) as inamt_1,sum(OutAmt1) as Outamt_1 "
            End If

            SQL = SQL & " ,sum(BalQty_1) as BalQty_2,sum(op) as opqty,sum(MinQty) as inqty_1,sum(MoutQty) as Outqty_1 "
            SQL = SQL & " ,sum(BalQtyAlt_1) as BalQtyAlt_2 ,sum(opAlt) as opqtyAlt,sum(MinQtyAlt) as inqtyAlt_1,sum(MoutQtyAlt) as OutqtyAlt_1"
            SQL = SQL & " ,sum(BalQtySub_1) as BalQtySub_2 ,sum(opSub) as opqtySub,sum(MinQtySub) as inqtySub_1,sum(MoutQtySub) as OutqtySub_1"

            ' Branch one is the closing position as at the end date.
            SQL = SQL & " from  (select RPT.code,RPT.iname,RPT.parentgrp "

            If IsAmtPresent = True Then
                SQL = SQL & " ,0 as opAmt,sum(tb2.Balamt) as Balamt_1 ,0 as InAmt1,0 as OutAmt1"
            End If

            SQL = SQL & " ,0 as  op,sum(tb2.BalQty) as BalQty_1, 0 as MinQty,0 as MoutQty  "
            SQL = SQL & " ,0 as  opAlt,sum(tb2.BalQtyAlt) as BalQtyAlt_1, 0 as MinQtyAlt,0 as MoutQtyAlt  "
            SQL = SQL & " ,0 as  opSub,sum(tb2.BalQtySub) as BalQtySub_1, 0 as MinQtySub,0 as MoutQtySub  "

            SQL = SQL & " ,(select name from master1 where code = rpt.parentgrp) as parentname"


            ' For each item with b18 = -1 and MasterType 6, and each center code in mastercode2,
            ' RPT finds the latest ledger date on or before the end date. tb2 is joined back on
            ' that item, center and date, and its BalQty, BalQtyAlt, BalQtySub and Balamt are
            ' summed as the closing values.
            SQL = SQL & " from (( select m1.code,m1.name as iname,tb1.mastercode2,m1.parentgrp,max(tb1.date) as lastdate   from (Master1 as m1 left"

            SQL = SQL & " join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code) where m1.b18 = -1 and m1.MasterType = 6 and tb1.Date   <=  " & Code_AccountDateFormat(CDate(ReportFilters(6)), 0, False)

            SQL = SQL & "  and tb1.mastercode2  " & TempStr & _TempGrpQry
            SQL = SQL & " group by Code,Name,ParentGrp,tb1.mastercode2 ) as  RPT left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) "
            SQL = SQL & "  where  tb2.mastercode2  " & TempStr & " "

            SQL = SQL & " group by  RPT.Code,RPT.iname,RPT.ParentGrp   "

            SQL = SQL & " union all"

            ' Branch two totals InQty, OutQty and their Alt, Sub and amount counterparts over
            ' ledger rows dated from the start date to the end date; BETWEEN includes both ends.
            SQL = SQL & " select m1.code,m1.name  as iname,m1.parentgrp "

            If IsAmtPresent = True Then
                SQL = SQL & ",0 as opAmt ,0  as Balamt_1,sum(InAmt) as InAmt1,sum(OutAmt) as OutAmt1"
            End If

            SQL = SQL & ",0 as op,0 as BalQty_1 ,sum(InQty) as MinQty,sum(outQty) as MoutQty  "
            SQL = SQL & " ,0 as opAlt,0 as BalQtyAlt_1 ,sum(InQtyAlt) as MinQtyAlt,sum(OutQtyAlt) as MoutQtyAlt"

            SQL = SQL & " ,0 as opSub,0 as BalQtySub_1 ,sum(InQtySub) as MinQtySub,sum(OutQtySub) as MoutQtySub"

            SQL = SQL & " ,(select name from master1 where code = m1.parentgrp) as parentname"

            SQL = SQL & " from  master1 as m1 left join tb_Stockledger as stk on m1.code = stk.mastercode1 "

            SQL = SQL & " where m1.b18 = -1 and m1.mastertype = 6  and stk.date between  " & Code_AccountDateFormat(CDate(ReportFilters(5)), 0, False) & " and " & Code_AccountDateFormat(CDate(ReportFilters(6)), 0, False)
            SQL = SQL & " and stk.mastercode2  " & TempStr & _TempGrpQry
            SQL = SQL & "  group by  m1.Code,m1.name,m1.ParentGrp  "

            SQL = SQL & " union all"

            ' Branch three is the opening position. It is built like branch one but uses the
            ' latest ledger date strictly before the start date, so a row dated on the start date
            ' counts as movement, not as opening.
            SQL = SQL & "  select RPT.code,RPT.iname,RPT.parentgrp "
            If IsAmtPresent = True Then
                SQL = SQL & " ,sum(tb2.Balamt) as opAmt,0 as Balamt_1 ,0 as InAmt1,0 as OutAmt1"
            End If
            SQL = SQL & " ,sum(tb2.BalQty) as  op,0 as BalQty_1, 0 as MinQty,0 as MoutQty  "
            SQL = SQL & " ,sum(tb2.BalQtyAlt) as  opAlt,0 as BalQtyAlt_1, 0 as MinQtyAlt,0 as MoutQtyAlt  "
            SQL = SQL & " ,sum(tb2.BalQtySub) as  opSub,0 as BalQtySub_1, 0 as MinQtySub,0 as MoutQtySub "
            SQL = SQL & " ,(select name from master1 where code = rpt.parentgrp) as parentname"

            SQL = SQL & " from (( select m1.code,m1.name as iname,tb1.mastercode2,m1.parentgrp,max(tb1.date) as lastdate   from (Master1 as m1 left"

            SQL = SQL & " join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code) where m1.b18 = -1 and m1.MasterType = 6 and tb1.Date   <  " & Code_AccountDateFormat(CDate(ReportFilters(5)), 0, False)

            SQL = SQL & "  and tb1.mastercode2  " & TempStr & _TempGrpQry
            SQL = SQL & " group by Code,Name,ParentGrp,tb1.mastercode2 ) as  RPT left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2) "
            SQL = SQL & " where  tb2.mastercode2  " & TempStr & " "

            SQL = SQL & " group by  RPT.Code,RPT.iname,RPT.ParentGrp   "
            ' Rolls up to one row per parent group; the Having clause drops rows whose parent
            ' group is null.
            SQL = SQL & " ) as vvk     group by  ParentGrp,parentname  "
            SQL = SQL & " Having  ParentGrp is not null "

            ' "N" hides groups whose summed main-unit closing quantity is zero; alternate and sub
            ' balances are not tested.
            If ReportFilters(8) = "N" Then SQL = SQL & " and sum(BalQty_1) <> 0 "

            ' MOVED ONLY keeps groups that have any main-unit inward or outward quantity in the
            ' range.
            If ReportFilters(9) = "MOVED ONLY" Then
                SQL = SQL & " and ( ParentGrp is null "
                SQL = SQL & " or sum(MinQty) <> 0 or sum(MOutQty) <> 0 "
                SQL = SQL & "   )"
            End If

            SQL = SQL & " "
            SQL = SQL & " ) as vvk2  "
            ' Sorting by group name gives the row order of the list.
            SQL = SQL & " order by Parentname"

            Dim OpBalAmt, AsOnDateBalAmt As Double
            OpBalAmt = 0
            AsOnDateBalAmt = 0
            ' Method 3 takes amounts straight from the ledger sums in the result set. Any other
            ' StkValueMethod values each group through Mix003_GetStkValueInDateAsOn instead. The
            ' initial 3 is replaced by the configured value at once.
            Dim DefaultTakStockMethodBasedOn As Integer = 3
            DefaultTakStockMethodBasedOn = StockConfig.StkValueMethod
            TempRec1 = QueryExecutor.RunSqlQueryReturn(SQL, 1)

            ' With no rows, the list keeps only its columns and GetGrandTotalOfEachColumn is not
            ' called.
            If TempRec1.RecordCount > 0 Then
                While TempRec1.EOF = False

                    ' Only the first eight slots are blanked. Later slots are overwritten on every
                    ' row, because each row writes the same number of cells for the layout chosen
                    ' in this call.
                    ArrFirstLine(0) = ""
                    ArrFirstLine(1) = ""
                    ArrFirstLine(2) = ""
                    ArrFirstLine(3) = ""
                    ArrFirstLine(4) = ""
                    ArrFirstLine(5) = ""
                    ArrFirstLine(6) = ""
                    ArrFirstLine(7) = ""

                    ' MaxColumn restarts at 0 and rises by one after each cell, so it is both the
                    ' cell index in ArrFirstLine and the slot in Throw_Total_Footer.
                    MaxColumn = 0
                    FirstOpeningAmt = 0 : AsOnDateBalAmt = 0
                    If IsAmtPresent = True Then
                        If DefaultTakStockMethodBasedOn = 3 Then
                            If IsAmtPresent = True Then
                                FirstOpeningAmt = CDbl(TempRec1.Fields("OpeningAmt").Value)
                                AsOnDateBalAmt = CDbl(TempRec1.Fields("Balamt_2").Value)
                            End If
                        Else
                            ' The valuation call gets the row's parentgrp code together with the
                            ' day before the start date for the opening value and the end date for
                            ' the closing value. Example: a report starting on the 1st of a month
                            ' values opening stock as at the last day of the previous month.
                            FirstOpeningAmt = Mix003_GetStkValueInDateAsOn(CDbl(TempRec1.Fields("parentgrp").Value), DateAdd(DateInterval.Day, -1, CDate(ReportFilters(5))), 0)
                            AsOnDateBalAmt = Mix003_GetStkValueInDateAsOn(CDbl(TempRec1.Fields("parentgrp").Value), CDate(ReportFilters(6)), 0)
                        End If
                    End If
                    ' Cell 0 is the group name from the subquery on master1.
                    ArrFirstLine(MaxColumn) = CStr(TempRec1.Fields("Parentname").Value)

                    MaxColumn = MaxColumn + 1

                    If MainQty = True Then

                        ' Each quantity cell goes through FRound with StockConfig.QtyDecimal, and
                        ' the same field value is added into that column's running total.
                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("opqty").Value), StockConfig.QtyDecimal)
                        ' A blank total slot is seeded with 0 so CDbl can read it. Totals are
                        ' stored back as formatted strings and parsed again on the next row.
                        ' Example: a slot holding "10.5" plus a row value of 2.25 becomes FRound
                        ' of 12.75.
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("opqty").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ' The opening amount comes from FirstOpeningAmt rather than a field,
                            ' so it follows the valuation method chosen above.
                            ArrFirstLine(MaxColumn) = FormatAmount(FirstOpeningAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + FirstOpeningAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("inqty_1").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("inqty_1").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(CDbl(TempRec1.Fields("inamt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + CDbl(TempRec1.Fields("inamt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("Outqty_1").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("Outqty_1").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(CDbl(TempRec1.Fields("OutAmt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("OutAmt_1").Value)), DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("Balqty_2").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("Balqty_2").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ' The closing amount likewise comes from AsOnDateBalAmt, set per row
                            ' by the chosen valuation method.
                            ArrFirstLine(MaxColumn) = FormatAmount(AsOnDateBalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + AsOnDateBalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                    End If

                    ' The alternate block mirrors the main block but reads the Alt quantity
                    ' fields. Its amount cells reuse the group-level amounts FirstOpeningAmt,
                    ' inamt_1, OutAmt_1 and AsOnDateBalAmt, because the query returns only one
                    ' amount set per group.
                    If AltQty = True Then

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("opqtyAlt").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("opqtyAlt").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(FirstOpeningAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + FirstOpeningAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("inqtyAlt_1").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("inqtyAlt_1").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(CDbl(TempRec1.Fields("inamt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("inamt_1").Value)), DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("OutqtyAlt_1").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("OutqtyAlt_1").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(CDbl(TempRec1.Fields("OutAmt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("OutAmt_1").Value)), DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("BalqtyAlt_2").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("BalqtyAlt_2").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(AsOnDateBalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + AsOnDateBalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                    End If

                    ' The sub block follows the same pattern with the Sub quantity fields and the
                    ' same shared amounts.
                    If SubQty = True Then

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("opqtySub").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("opqtySub").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(FirstOpeningAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + FirstOpeningAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("inqtySub_1").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("inqtySub_1").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(CDbl(TempRec1.Fields("inamt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("inamt_1").Value)), DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("OutqtySub_1").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("OutqtySub_1").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(CDbl(TempRec1.Fields("OutAmt_1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("OutAmt_1").Value)), DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                        ArrFirstLine(MaxColumn) = FRound(CStr(TempRec1.Fields("BalqtySub_2").Value), StockConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                        Throw_Total_Footer(MaxColumn) = FRound(CStr(CDbl(Throw_Total_Footer(MaxColumn)) + (CDbl(TempRec1.Fields("BalqtySub_2").Value))), StockConfig.QtyDecimal)
                        MaxColumn = MaxColumn + 1

                        If IsAmtPresent = True Then
                            ArrFirstLine(MaxColumn) = FormatAmount(AsOnDateBalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(MaxColumn))) = 0 Then Throw_Total_Footer(MaxColumn) = 0
                            Throw_Total_Footer(MaxColumn) = FormatAmount(CDbl(Throw_Total_Footer(MaxColumn)) + AsOnDateBalAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            MaxColumn = MaxColumn + 1
                        End If

                    End If
                    ' The row is built from the whole buffer, and cells map to columns by index.
                    Dim listItem As New ListViewItem(ArrFirstLine)

                    ' Red marks a negative main-unit closing quantity, whichever units are on
                    ' display.
                    If TempRec1.Fields("BalQty_2").Value < 0 Then listItem.ForeColor = Color.Red

                    ' The Tag is a semicolon-separated string: the fixed text
                    ' ClosingStockAlphabeticalDetailed, then the group name, then ReportFilters(2)
                    ' through ReportFilters(9) in order, ending with a semicolon.
                    listItem.Tag = "ClosingStockAlphabeticalDetailed;" & TempRec1.Fields("Parentname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";"
                    MastList.Items.Add(listItem)
                    TempRec1.MoveNext()
                End While
                ' The running per-row totals are replaced by whatever GetGrandTotalOfEachColumn
                ' returns for the filled list.
                Throw_Total_Footer = GetGrandTotalOfEachColumn(MastList, Throw_Total_Footer)
            End If
        End If
        ' Both paths reach these lines, so the global flags and the hidden progress bar are the
        ' same on return whether or not the list was rebuilt. DoEvents lets pending window
        ' messages run before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub

End Class
