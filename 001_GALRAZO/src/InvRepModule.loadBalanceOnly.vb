' Fills a ListView with each stock item's quantity balance, and optionally its price and value, as
' on a cut-off date, read from the running balances stored on TB_StockLedger rows. The method
' first handles a cancel request, then lays out columns from the ReportFilters flags, turns the
' location and item filters into SQL fragments, runs one query and walks its rows. For each row it
' writes cells, adds to footer totals and sets a drilldown tag. The column order set up before the
' query must match the order in which the row loop fills cells, since cells and Throw_Total_Footer
' share one running index.
Imports DATAOBJECT
Imports DataBaseLayer
Imports ExecuteQuery
Imports MastersRepository
Imports FetchReportDAL
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Management
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Math


Partial Public Class InvRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0-2 item filter, 3-5 location filter, 6 the report date,
    ''' 7 include zero-balance items, 8 parent group column, 9 the master1 column used as display
    ''' name and sort key, 10-12 main, alt and sub quantity columns, 13 price and amount, 14 MRP, 16
    ''' balance type; flags compare against the literal "Y".
    ''' </summary>
    Sub loadBalanceOnly(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim LastRow As Long


        Dim TotalRecords As Integer
        Dim SQLQuery As String
        Dim MasterSet As Recordset
        Dim Row() As String
        Dim Li As ListViewItem
        Dim StockGroup As String
        Dim Constraint As String
        Dim Constraint1 As String
        Dim LedgerFilter As String
        Dim ItemConstraint As String
        Dim StkValueMethod As Integer
        Dim MainPrice As Double
        Dim AltPrice As Double
        Dim SubPrice As Double
        Dim TotalValue As Double
        Dim MainQty As Double
        Dim ALTQty As Double
        Dim SubQty As Double
        Dim Value As Double
        Dim isNagativeStock As Boolean
        Dim I As Integer
        Dim StockRecordset As Recordset
        Dim ItemvalueSet As Recordset
        Dim itemRate As Double

        ''Add Code on 28-08-2009
        '' Cancel the report and reload Report with new setting 
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo Rtn
        End If
        ' Marks the report as loaded, so the next call with RefreshReport checked takes the cancel
        ' path above instead of rebuilding.
        ReportReload = True
        LableHading.Text = "Stock Status (Normal)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        FixHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        TotalRecords = 0
        SQLQuery = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
        MasterSet = New Recordset
        MasterSet = QueryExecutor.RunSqlQueryReturn(SQLQuery)
        TotalRecords = MasterSet.RecordCount

        ' Columns are added in a fixed order that the row loop repeats cell by cell; with only
        ' flags 10 and 13 set the grid is Item Details, Main Qty, Price, Main Unit, Amount at
        ' positions 0 to 4.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("MRP", 80, HorizontalAlignment.Right)
        End If

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Parent Group", 150, HorizontalAlignment.Left)
        End If

        If ReportFilters(10) = "Y" Then
            MastList.Columns.Add("Main Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
        End If
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("Alt Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
        End If
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Sub Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
        End If

        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
        End If

        SetGridColumnOrder(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        SetGridImageListOrder("ClosingStockAlphabeticalBalancesOnly", MastList)
        ' Fifteen cells cover the widest layout, which is thirteen columns: item, MRP, parent,
        ' three quantity groups of three, and amount.
        Row = New String(14) {}

        If AppGlobals.Comp_CompanyDateType = Comp_As_Financial Then
            Lbl_Header3.Text = "Report as on : " & GetDateInAccountDisplayFormat(ReportFilters(6))
        Else
            Lbl_Header3.Text = "Report as on : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If
        SQLQuery = ""
        Constraint1 = ""
        ' Closing balance takes ledger rows dated on or before the report date; any other value is
        ' treated as opening balance and takes only rows strictly before it, so that day's
        ' transactions are left out.
        If ReportFilters(16) = "Closing Bal." Then
            Constraint1 = "  <= " & ConvertDateToString(CDate(ReportFilters(6)), 0, False) & ""
        Else 'Opening Balance
            Constraint1 = "  < " & ConvertDateToString(CDate(ReportFilters(6)), 0, False) & ""
        End If
        Lbl_Header5.Text = "Balance Type : " & ReportFilters(16)
        ' Defaults: location code 0 when no location filter applies, no extra condition on the
        ' location masters, and zero balances dropped from the main query.
        Constraint = "= 0"
        StockGroup = ""
        LedgerFilter = " and  BalQty <> 0"
        StkValueMethod = 3
        ' Only method 3 reads the stored ledger amount; any other method makes the row loop call
        ' the costing functions for each item.
        StkValueMethod = InventorySettings.StkValueMethod

        ' Including zero-balance items removes the BalQty filter and, further down, appends a
        ' union of items with no ledger rows at the selected locations.
        If ReportFilters(7) = "Y" Then
            LedgerFilter = " "
        End If

        ' Constraint is appended after mastercode2 in the ledger queries, and StockGroup is
        ' appended to a query on location masters (mastertype 11) used for per-location costing,
        ' so both must pick the same locations. An unrecognised value keeps Constraint at = 0 and
        ' StockGroup empty.
        If ReportFilters(3) = "ALL" Then
            Constraint = " = 0"
            ' The location header is written only when multiple godowns are disabled.
            If InventorySettings.EnableMultiGodown = False Then
                Lbl_Header4.Text = "Location Range : " & ReportFilters(3)
            End If
        ElseIf ReportFilters(3) = "ONE" Then
            Constraint = " = " & MasterData.MasterName2Code(ReportFilters(5), 11)
            StockGroup = " and code = " & MasterData.MasterName2Code(ReportFilters(5), 11)
            If InventorySettings.EnableMultiGodown = False Then
                Lbl_Header4.Text = "Location Name : " & ReportFilters(5)
            End If
        ElseIf ReportFilters(3) = "GROUP" Then
            Constraint = " in ( select code from master1 where parentgrp in (  " & GetCommaSeperatedString(ReportFilters(4)) & " ))"
            StockGroup = " and  Parentgrp in (" & GetCommaSeperatedString(ReportFilters(4)) & " )"
            If InventorySettings.EnableMultiGodown = False Then
                Lbl_Header4.Text = "Location Group Name : " & ReportFilters(4)
            End If
        ElseIf ReportFilters(3) = "SELECTED" Then
            Constraint = " in (" & AppGlobals.TempSelectedMC & ")"
            StockGroup = " and  code in (" & AppGlobals.TempSelectedMC & " )"
            If InventorySettings.EnableMultiGodown = False Then
                Lbl_Header4.Text = "Location Range : " & ReportFilters(3)
            End If
        Else
            If InventorySettings.EnableMultiGodown = False Then
                Lbl_Header4.Text = "Location Range : " & ReportFilters(3)
            End If
        End If

        ItemConstraint = " "
        ' ItemConstraint narrows m1 in both the ledger query and the zero-balance union; with no
        ' recognised value it stays blank and every item of mastertype 6 with b18 = -1 is listed.
        If ReportFilters(0) = "ONE" Then
            ItemConstraint = " and m1.code = " & MasterData.MasterName2Code(ReportFilters(2), 6)
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            ItemConstraint = "  and m1.Parentgrp in ( " & GetCommaSeperatedCodeString(ReportFilters(1)) & "-1 )"
            Lbl_Header2.Text = "Item Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            ItemConstraint = "  and m1.code in (" & AppGlobals.TempSelectedItem & ")"
            Lbl_Header2.Text = "Item Range : " & ReportFilters(0)
        Else
            Lbl_Header2.Text = "Item Range : " & ReportFilters(0)
        End If

        ' RPT finds, for each item and each matching location, the latest ledger date within the
        ' cut-off; tb2 then joins the ledger rows on exactly that date, whose balance columns hold
        ' running totals, and the outer group sums them across locations. An item whose last rows
        ' show 12 units at one location and 8 at another yields BalQty_1 = 20.
        SQLQuery = " select * from (select  RPT.code,RPT.iname,RPT.iname2,RPT.parentgrp,rpt.v25,sum(tb2.BalQty) as BalQty_1,sum(tb2.BalQtyAlt)  as BalQtyAlt_1,sum(tb2.BalQtySub)  as BalQtySub_1,sum(tb2.Balamt) as Balamt_1"
        SQLQuery = SQLQuery & " ,(select name from master1 where code = rpt.v1) as unit,(select name from master1 where code = rpt.v4) as unitalt,(select name from master1 where code = rpt.v8) as unitsub,(select name from master1 where code = rpt.parentgrp) as parentname"

        ' ReportFilters(9) is spliced in as a column name, both as iname2 and in the group by, so
        ' it has to name a master1 column.
        SQLQuery = SQLQuery & " from ((select m1.code,m1.name as iname,m1." & ReportFilters(9) & " as iname2,m1.parentgrp,tb1.mastercode2,max(tb1.date) as lastdate,m1.v1,m1.v4,m1.v8,m1.v25" & _
                    " from (Master1 as m1 left join TB_StockLedger as tb1 on tb1.MasterCode1 = m1.Code)"

        SQLQuery = SQLQuery & " where  m1.b18 = -1 and m1.MasterType = 6 and tb1.Date " & Constraint1 & " and tb1.mastercode2 " & Constraint & ItemConstraint & " group by Code,Name," & ReportFilters(9) & ",ParentGrp,m1.v1,m1.v4,m1.v8,m1.v25,tb1.mastercode2) as  RPT"
        SQLQuery = SQLQuery & " left join TB_StockLedger as tb2 on tb2.MasterCode1 = RPT.Code and tb2.Date = RPT.lastdate and tb2.mastercode2 = rpt.mastercode2)" & _
                    " where  tb2.mastercode2 " & Constraint & LedgerFilter & " group by  RPT.Code,RPT.iname,RPT.iname2,RPT.ParentGrp,rpt.v1,rpt.v4,rpt.v8,rpt.v25  "

        ' The union adds items with no ledger row at any selected location, regardless of date,
        ' with zero balances; its select list must match the main select in count and order.
        If ReportFilters(7) = "Y" Then
            SQLQuery = SQLQuery & "  union all"
            SQLQuery = SQLQuery & " select m1.code,m1.name as iname,m1." & ReportFilters(9) & " as iname2,m1.parentgrp,m1.v25,0 as BalQty_1,0  as BalQtyAlt_1,0  as BalQtySub_1,0 as Balamt_1"
            SQLQuery = SQLQuery & " ,(select name from master1 where code =  m1.v1) as unit,(select name from master1 where code =  m1.v4) as unitalt "
            SQLQuery = SQLQuery & " ,(select name from master1 where code =  m1.v8) as unitsub,(select name from master1 where code = m1.parentgrp) as parentname"
            SQLQuery = SQLQuery & " from master1 as m1 where mastertype = 6 and b18 = -1 and code not in (select mastercode1 from TB_StockLedger where MasterCode2  " & Constraint & " group by MasterCode1) " & ItemConstraint
        End If
        ' Wrapping both parts as ott lets one order by on the display name cover the whole result.
        SQLQuery = SQLQuery & " ) as ott order by iname2"


        MainPrice = 0
        AltPrice = 0
        SubPrice = 0
        Value = 0
        TotalValue = 0
        MainQty = 0
        ALTQty = 0
        SubQty = 0
        isNagativeStock = False
        I = 0

        StockRecordset = QueryExecutor.RunSqlQueryReturn(SQLQuery)

        itemRate = -9999999

        ' Progress is LastRow over the record count, taken before the increment: with 4 records
        ' the bar shows 25, 50, 75 and 100.
        LastRow = 1


        ' Redrawing is suspended until the EndUpdate at Rtn.
        MastList.BeginUpdate()

        If StockRecordset.RecordCount > 0 Then
            While Not StockRecordset.EOF
                ' Checked once per row; leaving through Rtn keeps the rows already added and skips
                ' the footer total step.
                If AppGlobals.reportAbort = True Then
                    GoTo Rtn
                End If
                PrgressBar.Value = ((LastRow / StockRecordset.RecordCount) * 100)
                LastRow = LastRow + 1
                ' Only the first seven cells are blanked; every later cell in use is assigned on
                ' each row.
                Row(0) = ""
                Row(1) = ""
                Row(2) = ""
                Row(3) = ""
                Row(4) = ""
                Row(5) = ""
                Row(6) = ""
                I = 0

                ' Reset per row so a DBNull balance field reads as zero rather than the previous
                ' item's figure.
                MainPrice = 0
                AltPrice = 0
                SubPrice = 0
                Value = 0
                MainQty = 0
                ALTQty = 0
                SubQty = 0
                isNagativeStock = False

                If IsDBNull(StockRecordset.Fields("Balqty_1").Value) = False Then
                    MainQty = StockRecordset.Fields("Balqty_1").Value
                End If
                If IsDBNull(StockRecordset.Fields("Balqtyalt_1").Value) = False Then
                    ALTQty = StockRecordset.Fields("Balqtyalt_1").Value
                End If
                If IsDBNull(StockRecordset.Fields("Balqtysub_1").Value) = False Then
                    SubQty = StockRecordset.Fields("Balqtysub_1").Value
                End If

                ' With price columns on, Value is the item's stock value: method 3 takes the
                ' summed ledger amount; otherwise ALL asks for one value across locations, while a
                ' location filter re-reads the matching locations through StockGroup and adds each
                ' location's costing value, so locations worth 300 and 200 give 500.
                If ReportFilters(13) = "Y" Then
                    If StkValueMethod = 3 Then
                        If IsDBNull(StockRecordset.Fields("Balamt_1").Value) = False Then
                            Value = StockRecordset.Fields("Balamt_1").Value
                        End If
                    Else
                        If ReportFilters(3) = "ALL" Then
                            Value = Value + MasterData.ItemCostingValueWithoutMC(StockRecordset.Fields("code").Value, ReportFilters(6))

                        Else
                            ' This query runs once per item row whenever a location filter is in
                            ' use.
                            ItemvalueSet = QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & StockGroup)
                            If ItemvalueSet.RecordCount > 0 Then
                                While (Not ItemvalueSet.EOF)
                                    Value = Value + MasterData.ItemCostingValue(StockRecordset.Fields("code").Value, ItemvalueSet.Fields("code").Value, ReportFilters(6))
                                    ItemvalueSet.MoveNext()
                                End While
                            End If

                        End If

                    End If
                    ' Each unit's price is the total value over that unit's quantity: a value of
                    ' 500 over a main quantity of 20 gives 25.
                    MainPrice = Value / MainQty
                    AltPrice = Value / ALTQty
                    SubPrice = Value / SubQty
                End If

                Row(I) = StockRecordset.Fields("Iname2").Value
                I = I + 1
                If ReportFilters(14) = "Y" Then
                    Row(I) = g_RoundDecimal(StockRecordset.Fields("v25").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    I = I + 1
                End If

                If ReportFilters(8) = "Y" Then
                    If IsDBNull(StockRecordset.Fields("parentname").Value) = False Then
                        Row(I) = StockRecordset.Fields("parentname").Value
                    End If
                    I = I + 1
                End If

                If ReportFilters(10) = "Y" Then
                    Row(I) = g_RoundDecValue(MainQty, InventorySettings.QtyDecimal)
                    ' Footer totals share the cell's index; an empty slot is seeded with 0 and the
                    ' running sum is re-rounded each time, so 12.5 then 7.25 with two places gives
                    ' 19.75.
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = g_RoundDecValue(Throw_Total_Footer(I) + MainQty, InventorySettings.QtyDecimal)
                    I = I + 1
                    If ReportFilters(13) = "Y" Then
                        Row(I) = g_RoundDecimal(MainPrice, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        I = I + 1
                    End If
                    Row(I) = StockRecordset.Fields("Unit").Value
                    I = I + 1
                    ' The negative check rounds to currency places rather than quantity places, so
                    ' -0.001 with two currency places rounds to 0 and is not flagged.
                    If g_RoundDecimal(MainQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then isNagativeStock = True
                End If
                If ReportFilters(11) = "Y" Then
                    Row(I) = g_RoundDecValue(ALTQty, InventorySettings.AltQtyDecimal)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = g_RoundDecValue(Throw_Total_Footer(I) + ALTQty, InventorySettings.AltQtyDecimal)
                    I = I + 1
                    If ReportFilters(13) = "Y" Then
                        Row(I) = g_RoundDecimal(AltPrice, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        I = I + 1
                    End If
                    If IsDBNull(StockRecordset.Fields("Unitalt").Value) = False Then
                        Row(I) = StockRecordset.Fields("Unitalt").Value
                    Else
                        Row(I) = ""
                    End If
                    I = I + 1
                    If g_RoundDecimal(ALTQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then isNagativeStock = True
                End If
                If ReportFilters(12) = "Y" Then
                    Row(I) = g_RoundDecValue(SubQty, InventorySettings.SubUnitDecimal)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = g_RoundDecValue(Throw_Total_Footer(I) + SubQty, InventorySettings.SubUnitDecimal)
                    I = I + 1
                    If ReportFilters(13) = "Y" Then
                        Row(I) = g_RoundDecimal(SubPrice, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        I = I + 1
                    End If
                    If IsDBNull(StockRecordset.Fields("Unitsub").Value) = False Then
                        Row(I) = StockRecordset.Fields("Unitsub").Value
                    Else
                        Row(I) = ""
                    End If
                    I = I + 1
                    If g_RoundDecimal(SubQty, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) < 0 Then isNagativeStock = True
                End If
                ' Amount is the last column and carries its own footer total in the same way.
                If ReportFilters(13) = "Y" Then
                    Row(I) = g_RoundDecimal(Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                    Throw_Total_Footer(I) = g_RoundDecimal(Throw_Total_Footer(I) + Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    I = I + 1
                End If

                AddInGrid(MastList, Row, 0, 1, 1, 1, StockRecordset.Fields("code").Value)
                Li = New ListViewItem(Row)
                ' A row turns red if any displayed quantity rounds below zero.
                If isNagativeStock = True Then
                    Li.ForeColor = Color.Red
                End If

                ' multiple drilldown
                '---------------------------------------------------
                If InventorySettings.SerialNoWiseDetails = True Then
                    ' The tag is a semicolon list for drilling into the item-wise stock ledger:
                    ' item name, the three location filters, books-from date, report date, name
                    ' column, the four column flags, a fixed N, ReportFilters(15), then six flags
                    ' whose first four select serial-number, parameter, batch or MRP detail and
                    ' whose last two are always Y and N.
                    Li.Tag = "StockLedgerItemWise;" & StockRecordset.Fields("iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) _
                                 & ";" & ReportFilters(5) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & _
                                    ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(15) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If

                ' Each enabled setting overwrites the tag, so when several are on the last one
                ' checked wins: MRP over batch over parameter over serial number.
                If InventorySettings.ParameterDetails = True Then
                    Li.Tag = "StockLedgerItemWise;" & StockRecordset.Fields("iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) _
                                 & ";" & ReportFilters(5) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & _
                                    ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(15) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If

                If InventorySettings.EnableBatch = True Then
                    Li.Tag = "StockLedgerItemWise;" & StockRecordset.Fields("iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) _
                                 & ";" & ReportFilters(5) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & _
                                    ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(15) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If

                If InventorySettings.MRPWiseDetails = True Then
                    Li.Tag = "StockLedgerItemWise;" & StockRecordset.Fields("iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) _
                                 & ";" & ReportFilters(5) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & _
                                    ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(15) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";" & "N" & ";"
                End If
                ' With none of the four detail settings on, all four selector flags are N.
                If InventorySettings.SerialNoWiseDetails = False And InventorySettings.ParameterDetails = False And InventorySettings.EnableBatch = False And InventorySettings.MRPWiseDetails = False Then
                    Li.Tag = "StockLedgerItemWise;" & StockRecordset.Fields("iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) _
                                 & ";" & ReportFilters(5) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & _
                                    ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(15) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";"
                End If
                MastList.Items.Add(Li)
                StockRecordset.MoveNext()
            End While
        End If
        ' FooterTotalStr receives the accumulated totals and its result replaces the caller's
        ' array through ByRef.
        Throw_Total_Footer = FooterTotalStr(MastList, Throw_Total_Footer)

' Rtn is reached after the loop, from an abort inside it, or from the cancel path at the top, so
' every exit ends the list update and hides the progress bar.
Rtn:    MastList.EndUpdate()

        ''Reset Report Cancel Handlers
        AppGlobals.tmpentercnt = True
        ' No path here sets reportAbort back to False, and the row loop stops at its first row
        ' while it is True.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
