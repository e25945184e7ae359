' Builds a closing-stock report with one row per machine ("MC") into a ListView, or, when the
' refresh box is ticked and a load has already run, only raises the shared abort flags. In the
' load path it sets the columns and header labels from ReportFilters and reads the masters of
' mastertype 11. For each of those masters it queries the matching items with their opening stock
' and sums each item's transaction quantities up to the report date. Opening plus summed
' quantities are added into per-MC totals, and a row is shown only when the main total is
' non-zero. Column totals build up in Throw_Total_Footer, and each row's Tag carries a
' semicolon-separated parameter string for a follow-up report. Both paths end by setting
' AppGlobals.tmpentercnt and AppGlobals.reportAbort to True and hiding the progress bar.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class MixReport

    Public Sub loadClosingStockMCWise2(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim RsMain2 As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim gItemStock As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim tmpCounter As Long

        ' Because ReportReload is ByRef and the load path sets it to True, the caller's flag
        ' records that a load has run, and a later call with the box ticked lands here. This
        ' branch only sets the shared flags, so any loop that tests AppGlobals.reportAbort, such
        ' as the MC loop below, stops at its next check.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else
            ' Set before any query runs, so the caller sees ReportReload as True even if the MC
            ' loop is later cut short by the abort flag.
            ReportReload = True
            LableHading.Text = "MC Wise Closing Stock"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            clearHeaderandFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Particular", 240, Windows.Forms.HorizontalAlignment.Left)
            ' ReportFilters(9) to (12) switch the Main, Alt, Sub and Amount columns on with "Y".
            ' The same flags decide below which SqlStrTmp slot each total goes into, which keeps
            ' cells and columns aligned. For example, with (9) = "N" and (10) = "Y", the Alt total
            ' lands in slot 1, right after the name.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Main Qty.", 150, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Alt Qty.", 150, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Sub Qty.", 150, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Amount", 150, Windows.Forms.HorizontalAlignment.Right)
            End If

            clearHeaderandFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters(0) is the item filter mode; (1) holds the group name and (2) the item
            ' or category name. Any other mode leaves Lbl_Header2 as clearHeaderandFooter left it.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
            End If

            ' ReportFilters(3) is the MC filter mode, with (4) the MC group and (5) the MC name.
            ' The same four values pick the WHERE clause of the MC query further down.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "All MC"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "MC Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header4.Text = "Selected MC"
            End If

            ' ReportFilters(6) is the report date and must be a string CDate can convert;
            ' otherwise the conversion throws here, before any query runs.
            If AppGlobals.Comp_CompanyDateType = gRoman_BooksFrom_CurrentPeriod_Date Then
                Lbl_Header5.Text = "Report Date As On : " & gABL(CDate(ReportFilters(6)))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            Dim ParcelBin As Long
            Dim rsTemp As Recordset = New Recordset
            Dim SqlStr As String = "Select v10 from config where mastercode=1"
            rsTemp = RsMain2.RunSqlQueryReturn(SqlStr, 1)
            ' ParcelBin is read only when the config row exists; otherwise it keeps its default of
            ' 0.
            If rsTemp.RecordCount > 0 Then
                ParcelBin = rsTemp.Fields("v10").Value
            End If

            Dim BtripCode As String

            Dim bChk As Integer = 0
            bChk = gItemStock.StkValueMethod

            ' BtripCode is a SQL fragment that both transaction queries prefix with "T1.". The two
            ' lists differ only in voucher type 39, which is excluded unless
            ' EnableJobWorkOut_JobTranfQty is set.
            If gItemStock.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                BtripCode = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                BtripCode = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            Dim date_4 As Date
            Dim Sqlstring_3 As String
            Dim Sqlstring_4 As Date
            Dim DatesFrom As String
            Dim Sqlstring_5 As String

            ' date_4 is the as-on date passed to ItemCostingValue for every item row.
            date_4 = CDate(ReportFilters(6))

            Dim SqlStrTmp() As String
            Dim lvItem1 As Windows.Forms.ListViewItem

            ' Slot 0 holds the MC name, and slots 1 to 4 hold up to four value cells, in the order
            ' of the enabled columns.
            SqlStrTmp = New String(7) {}

            FillStListView("ClosingStockMCWise", MastList)

            MastList.View = Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The comparison is "<=", so transactions dated on the report date itself are
            ' included. The string begins with "dated" so that it can follow "T1." in the queries.
            DatesFrom = "   dated <= " & DateToSqlString(CDate(ReportFilters(6)), 0, False) & ""
            Sqlstring_4 = DateAdd(DateInterval.Day, -1, CDate(ReportFilters(6)))
            ' Masters of mastertype 11 are the rows the report lists. Name fills the first cell,
            ' Code joins the item and transaction queries, and B6 is tested for the bin
            ' drill-down.
            Sqlstring_5 = "Select Name,Code,B6 from master1 where mastertype=11 "
            If ReportFilters(3) = "ALL" Then
            ElseIf ReportFilters(3) = "GROUP" Then
                ' The appended "-1)" closes the list. It gives "in (-1)" when the helper returns
                ' nothing, and it relies on a non-empty result ending in a comma.
                Sqlstring_5 = Sqlstring_5 & " and parentgrp in (" & GetMachineGroupList(ReportFilters(4)) & "-1)"
            ElseIf ReportFilters(3) = "ONE" Then
                Sqlstring_5 = Sqlstring_5 & " and Code = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC is inserted as is, so it must already be a
                ' comma-separated list of at least one code.
                Sqlstring_5 = Sqlstring_5 & " and Code in ( " & AppGlobals.TempSelectedMC & ") "
            End If
            Sqlstring_5 = Sqlstring_5 & " order by name "

            Dim rs_Mc As Recordset = New Recordset
            rs_Mc = RsMain2.RunSqlQueryReturn(Sqlstring_5, 1)

            Dim OpeningBalancemain As Double
            Dim OpeningBalancealt As Double
            Dim OpeningBalancesub As Double
            Dim OpeningBalanceAmount As Double

            Dim DebitBalancemain As Double = 0
            Dim DebitBalancealt As Double = 0
            Dim DebitBalancesub As Double = 0

            Dim CreditBalancemain As Double
            Dim CreditBalancealt As Double
            Dim CreditBalancesub As Double

            Dim DebAmt As Double

            Dim ClosingQtymain As Double
            Dim ClosingQtyalt As Double
            Dim ClosingQtysub As Double
            Dim ClosingAmount As Double = 0
            Dim ClosingAmount1 As Double
            Dim RunningAmount As Double = 0
            Dim LastIName As Long = -1

            Dim mmain As Double
            Dim malt As Double
            Dim msub As Double
            Dim mAmount As Double

            ' The counter starts at 1, so the bar shows each MC as done when it starts. With 4 MCs
            ' the values are 25, 50, 75 and 100.
            tmpCounter = 1

            If rs_Mc.RecordCount > 0 Then
                Do While Not rs_Mc.EOF
                    ' The abort flag is tested only once per MC, so a stop request takes effect
                    ' between machines, never inside an item loop.
                    If AppGlobals.reportAbort Then
                        Exit Do
                    End If

                    PrgressBar.Value = CInt((tmpCounter / rs_Mc.RecordCount) * 100)
                    tmpCounter = tmpCounter + 1

                    SqlStrTmp(0) = ""
                    SqlStrTmp(1) = ""
                    SqlStrTmp(2) = ""
                    SqlStrTmp(3) = ""
                    SqlStrTmp(4) = ""
                    SqlStrTmp(5) = ""
                    SqlStrTmp(6) = ""

                    ' The four totals and the repeat-row marker start fresh for each MC, so
                    ' nothing carries over from the previous machine.
                    mmain = 0
                    malt = 0
                    msub = 0
                    mAmount = 0
                    LastIName = -1

                    '''Item Allowed for this MC or not..
                    Dim SqlStr3 As String

                    ' The LEFT JOIN supplies opening stock per item. The OR in the WHERE also
                    ' admits mastertype 6 items with b18 = -1, whatever MC their opening rows
                    ' belong to. Such an item can come back in more than one row, and ordering by
                    ' ItemName keeps rows of the same code together.
                    SqlStr3 = "select * from(select name as ItemName,code,mastertype,"
                    SqlStr3 = SqlStr3 & " O1.v1 as MainOpeningStock, O1.v2 as AltOpeningStock, O1.v3 as SubOpeningStock, O1.v4 as OpeningValue  "
                    SqlStr3 = SqlStr3 & " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
                    ' The derived table opened above is closed by the ")" appended after the item
                    ' filter, which applies to both branches of the condition.
                    SqlStr3 = SqlStr3 & " where ((O1.mastercode2=" & rs_Mc.Fields("code").Value & ") or (M1.mastertype=6 and M1.b18=-1)) "

                    If ReportFilters(0) = "ONE" Then
                        ' Item mode ONE matches either the name or the alias, with single quotes
                        ' doubled inside the literal. ALL adds no condition.
                        SqlStr3 = SqlStr3 & " and (M1.name = '" & Replace(ReportFilters(2) & "", "'", "''") & "' or M1.alias = '" & Replace(ReportFilters(2) & "", "'", "''") & "') "
                    ElseIf ReportFilters(0) = "ALL" Then
                        SqlStr3 = SqlStr3 & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        ' Same "-1)" closing as the MC group list, so the same comma rule applies
                        ' to GetItemGroupList.
                        SqlStr3 = SqlStr3 & " and M1.parentgrp in (" & GetItemGroupList(ReportFilters(1)) & "-1) "
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        SqlStr3 = SqlStr3 & " and M1.code in (" & AppGlobals.TempSelectedItem & ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        ' CATEGORY restricts M1.code to the single code MasterName2Code returns
                        ' for ReportFilters(2) with type 121.
                        SqlStr3 = SqlStr3 & " and M1.code in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                    End If

                    SqlStr3 = SqlStr3 & ") as M order by M.ItemName"

                    Dim rsItem As Recordset = New Recordset
                    rsItem = RsMain2.RunSqlQueryReturn(SqlStr3, 1)

                    Dim i As Integer

                    Do While Not rsItem.EOF
                        SqlStrTmp(0) = ""
                        SqlStrTmp(1) = ""
                        SqlStrTmp(2) = ""
                        SqlStrTmp(3) = ""
                        SqlStrTmp(4) = ""
                        SqlStrTmp(5) = ""
                        SqlStrTmp(6) = ""

                        ' ReportFilters(13) = "N" sums tran2 only. Any other value also adds the
                        ' matching masterbundle rows through UNION ALL and sums both parts. Either
                        ' form is an aggregate without GROUP BY, so it returns exactly one row,
                        ' and the loop below runs once per item row.
                        If ReportFilters(13) = "N" Then
                            Sqlstring_3 = "select mainqty,altqty,subqty,tAmt from ("
                            Sqlstring_3 = Sqlstring_3 & " select sum(T1.v145) as mainqty, sum(T1.v146) as altqty, sum(T1.v147) as subqty, sum(T1.v151) as tAmt "
                            Sqlstring_3 = Sqlstring_3 & " from tran2 as T1"
                            Sqlstring_3 = Sqlstring_3 & " where "
                            Sqlstring_3 = Sqlstring_3 & " T1.mastercode1=" & rsItem.Fields("code").Value & " and T1.mastercode2=" & rs_Mc.Fields("code").Value & ""
                            ' The subquery drops every voucher that has any tran2 row with
                            ' adjrectype 25 or 8 and vchtype 9 or 2, not only the rows that match
                            ' those values. Only trantype 1 rows are summed.
                            Sqlstring_3 = Sqlstring_3 & " and T1." & BtripCode & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and T1.trantype=1 and T1." & DatesFrom & ""
                            Sqlstring_3 = Sqlstring_3 & ") as v"
                        Else
                            Sqlstring_3 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("

                            Sqlstring_3 = Sqlstring_3 & " select sum(T1.v145) as mainqty1, sum(T1.v146) as altqty1, sum(T1.v147) as subqty1, sum(T1.v151) as tAmt1"
                            Sqlstring_3 = Sqlstring_3 & " from tran2 as T1"
                            Sqlstring_3 = Sqlstring_3 & " where "
                            Sqlstring_3 = Sqlstring_3 & " T1.mastercode1=" & rsItem.Fields("code").Value & " and T1.mastercode2=" & rs_Mc.Fields("code").Value & ""
                            Sqlstring_3 = Sqlstring_3 & " and T1." & BtripCode & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and T1.trantype=1 and T1." & DatesFrom & ""
                            Sqlstring_3 = Sqlstring_3 & " union all "

                            Sqlstring_3 = Sqlstring_3 & " select sum(T1.mainqty) as mainqty1, sum(T1.altqty) as altqty1, sum(T1.subqty) as subqty1, sum(T1.GrdTag_GrdAmount) as tAmt1"
                            Sqlstring_3 = Sqlstring_3 & " from masterbundle as T1"
                            Sqlstring_3 = Sqlstring_3 & " where "
                            Sqlstring_3 = Sqlstring_3 & " T1.griditemcode=" & rsItem.Fields("code").Value & " and T1.mccode=" & rs_Mc.Fields("code").Value & ""
                            ' The masterbundle part matches on griditemcode and mccode instead of
                            ' mastercode1 and mastercode2. It has no trantype condition, but it
                            ' uses the same voucher and date exclusions as the tran2 part.
                            Sqlstring_3 = Sqlstring_3 & " and T1." & BtripCode & " and T1.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and T1." & DatesFrom & ""
                            Sqlstring_3 = Sqlstring_3 & ") as v"
                        End If

                        Dim rsParty As Recordset = New Recordset
                        rsParty = RsMain2.RunSqlQueryReturn(Sqlstring_3, 1)

                        Do While Not rsParty.EOF
                            SqlStrTmp(0) = ""
                            SqlStrTmp(1) = ""
                            SqlStrTmp(2) = ""
                            SqlStrTmp(3) = ""
                            SqlStrTmp(4) = ""
                            SqlStrTmp(5) = ""
                            SqlStrTmp(6) = ""

                            ' A SUM over no matching rows gives NULL, so an item with no
                            ' transactions for this MC gets 0 here and keeps only its opening
                            ' stock.
                            If Not IsDBNull(rsParty.Fields("mainqty").Value) Then
                                CreditBalancemain = rsParty.Fields("mainqty").Value
                            Else
                                CreditBalancemain = 0
                            End If
                            If Not IsDBNull(rsParty.Fields("altqty").Value) Then
                                CreditBalancealt = rsParty.Fields("altqty").Value
                            Else
                                CreditBalancealt = 0
                            End If
                            If Not IsDBNull(rsParty.Fields("subqty").Value) Then
                                CreditBalancesub = rsParty.Fields("subqty").Value
                            Else
                                CreditBalancesub = 0
                            End If

                            ' Opening values come from the item row of the outer query; a missing
                            ' masteropnitem row gives NULLs, which become 0.
                            If Not IsDBNull(rsItem.Fields("MainOpeningStock").Value) Then
                                OpeningBalancemain = rsItem.Fields("MainOpeningStock").Value
                            Else
                                OpeningBalancemain = 0
                            End If
                            If Not IsDBNull(rsItem.Fields("AltOpeningStock").Value) Then
                                OpeningBalancealt = rsItem.Fields("AltOpeningStock").Value
                            Else
                                OpeningBalancealt = 0
                            End If
                            If Not IsDBNull(rsItem.Fields("SubOpeningStock").Value) Then
                                OpeningBalancesub = rsItem.Fields("SubOpeningStock").Value
                            Else
                                OpeningBalancesub = 0
                            End If
                            If Not IsDBNull(rsItem.Fields("OpeningValue").Value) Then
                                OpeningBalanceAmount = rsItem.Fields("OpeningValue").Value
                            Else
                                OpeningBalanceAmount = 0
                            End If

                            If Not IsDBNull(rsParty.Fields("tAmt").Value) Then
                                DebAmt = rsParty.Fields("tAmt").Value
                            Else
                                DebAmt = 0
                            End If

                            ' Closing quantity is opening plus the signed sum of transaction
                            ' quantities. For example, an opening of 10 with summed movements of
                            ' -3 gives 7.
                            ClosingQtymain = OpeningBalancemain + CreditBalancemain
                            ClosingQtyalt = OpeningBalancealt + CreditBalancealt
                            ClosingQtysub = OpeningBalancesub + CreditBalancesub
                            ClosingAmount1 = DebAmt + OpeningBalanceAmount

                            ' Called once per item row, with the item code, the MC code and the
                            ' as-on date. Both branches below take the Amount figure from this
                            ' result.
                            ClosingAmount = MasterData.ItemCostingValue(rsItem.Fields("code").Value, rs_Mc.Fields("code").Value, date_4)

                            ' Rows for the same item code that follow one another share one
                            ' costing value, which is counted on the first of them only. LastIName
                            ' is reset to -1 for each machine so that its first row always counts.
                            If LastIName <> rsItem.Fields("code").Value Then
                                RunningAmount = ClosingAmount
                                ClosingAmount1 = RunningAmount
                            Else
                                ClosingAmount1 = 0
                            End If
                            LastIName = rsItem.Fields("code").Value

                            ' Each figure is passed through rptA123 with 2 and converted back with
                            ' CDbl before it is added. The MC totals therefore add those converted
                            ' values, not the raw doubles.
                            mmain = mmain + CDbl(rptA123(ClosingQtymain, 2))
                            malt = malt + CDbl(rptA123(ClosingQtyalt, 2))
                            msub = msub + CDbl(rptA123(ClosingQtysub, 2))
                            mAmount = mAmount + CDbl(rptA123(ClosingAmount1, 2))

                            rsParty.MoveNext()
                        Loop

                        lvItem1 = New Windows.Forms.ListViewItem(SqlStrTmp)
                        rsItem.MoveNext()
                    Loop

                    ' i is the next free cell and footer index. It starts at 1 because slot 0
                    ' holds the MC name.
                    i = 1
                    ' An MC produces a row only when its main-quantity total is non-zero. A
                    ' machine whose main quantity nets to 0 is left out even if its other totals
                    ' are not.
                    If mmain <> 0 Then
                        SqlStrTmp(0) = rs_Mc.Fields("Name").Value
                        If ReportFilters(9) = "Y" Then
                            If mmain > 0 Then
                                SqlStrTmp(i) = rptA123(mmain, 2)
                            Else
                                SqlStrTmp(i) = rptA123(mmain, 2)
                            End If

                            ' A blank footer slot is set to 0 first so the addition has a number
                            ' to work with. Under Option Strict Off the string and the double are
                            ' combined by late conversion. For example, a footer of "12.50" plus
                            ' an mmain of 7.5 is stored as rptA123 of 20 with 2.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = rptA123(Throw_Total_Footer(i) + mmain, 2)

                            i = i + 1
                        End If

                        If ReportFilters(10) = "Y" Then
                            If malt > 0 Then
                                SqlStrTmp(i) = rptA123(malt, 2)
                            Else
                                SqlStrTmp(i) = rptA123(malt, 2)
                            End If

                            ' Footer slot i matches the column just filled, so each footer holds
                            ' the running total of its own column across all listed MCs.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = rptA123(Throw_Total_Footer(i) + malt, 2)

                            i = i + 1
                        End If

                        If ReportFilters(11) = "Y" Then
                            If msub > 0 Then
                                SqlStrTmp(i) = rptA123(msub, 2)
                            Else
                                SqlStrTmp(i) = rptA123(msub, 2)
                            End If

                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = rptA123(Throw_Total_Footer(i) + msub, 2)

                            i = i + 1
                        End If

                        If ReportFilters(12) = "Y" Then
                            If mAmount > 0 Then
                                SqlStrTmp(i) = rptA123(mAmount, 2)
                            Else
                                SqlStrTmp(i) = rptA123(mAmount, 2)
                            End If

                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = rptA123(Throw_Total_Footer(i) + mAmount, 2)

                            i = i + 1
                        End If

                        lvItem1 = New Windows.Forms.ListViewItem(SqlStrTmp)

                        ' The Tag's first field names the follow-up report, and the remaining
                        ' semicolon-separated fields carry its filters. With bins enabled, only
                        ' MCs whose B6 is -1 get a Tag; the others are added without one.
                        If gItemStock.EnableBin = True Then
                            If rs_Mc.Fields("B6").Value = -1 Then
                                lvItem1.Tag = "BinWiseItemWise" & ";" & ReportFilters(6) & ";" & _
                                                ReportFilters(0) & ";" & ReportFilters(1) & ";" & _
                                                ReportFilters(2) & ";" & "Under MC" & ";" & rs_Mc.Fields("Name").Value & _
                                                ";" & "" & ";" & "Y" & ";" & _
                                                "Y" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & _
                                                ";" & ReportFilters(11) & ";" & _
                                                ReportFilters(12) & ";" & "N" & ";"
                            End If
                        Else
                            ' For a single item, the four Y/N fields after ReportFilters(13) line
                            ' up with serial number, parameter, batch and MRP detail, in that
                            ' order. The four Ifs are not exclusive, so when several settings are
                            ' on, the last true one sets the Tag, and MRP is checked last.
                            If ReportFilters(0) = "ONE" Then
                                If gItemStock.SerialNoWiseDetails = True Then
                                    lvItem1.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & _
                                                    "ONE" & ";" & "" & ";" & rs_Mc.Fields("Name").Value & ";" & _
                                                    AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & _
                                                    ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & _
                                                    ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & _
                                                    ";" & ReportFilters(13) & ";" & "Y" & ";" & "N" & ";" & "N" & _
                                                    ";" & "N" & ";" & "Y" & ";"
                                End If

                                If gItemStock.ParameterDetails = True Then
                                    lvItem1.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & _
                                                    "ONE" & ";" & "" & ";" & rs_Mc.Fields("Name").Value & ";" & _
                                                    AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & _
                                                    ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & _
                                                    ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & _
                                                    ";" & ReportFilters(13) & ";" & "N" & ";" & "Y" & ";" & "N" & _
                                                    ";" & "N" & ";" & "Y" & ";"
                                End If

                                If gItemStock.EnableBatch = True Then
                                    lvItem1.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & _
                                                    "ONE" & ";" & "" & ";" & rs_Mc.Fields("Name").Value & ";" & _
                                                    AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & _
                                                    ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & _
                                                    ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & _
                                                    ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "Y" & _
                                                    ";" & "N" & ";" & "Y" & ";"
                                End If

                                If gItemStock.MRPWiseDetails = True Then
                                    lvItem1.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & _
                                                    "ONE" & ";" & "" & ";" & rs_Mc.Fields("Name").Value & ";" & _
                                                    AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & _
                                                    ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & _
                                                    ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & _
                                                    ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & _
                                                    ";" & "Y" & ";" & "Y" & ";"
                                End If

                                ' When none of the four detail settings is on, all four fields are
                                ' "N". This case is listed separately so that every single-item
                                ' row still gets a Tag.
                                If gItemStock.SerialNoWiseDetails = False And gItemStock.ParameterDetails = False And gItemStock.EnableBatch = False And gItemStock.MRPWiseDetails = False Then
                                    lvItem1.Tag = "StockLedgerItemWise" & ";" & ReportFilters(2) & ";" & _
                                                    "ONE" & ";" & "" & ";" & rs_Mc.Fields("Name").Value & ";" & _
                                                    AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & _
                                                    ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & _
                                                    ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & _
                                                    ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & _
                                                    ";" & "N" & ";" & "Y" & ";"
                                End If
                            Else
                                ' For every item mode except ONE, the row opens the balances-only
                                ' report with the original item filter fields and this MC given as
                                ' a single ("ONE") master.
                                lvItem1.Tag = "ClosingStockAlphabeticalBalancesOnly" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & _
                                                ";" & "ONE" & ";" & "" & ";" & rs_Mc.Fields("Name").Value & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";" & "Y" & _
                                                ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & ReportFilters(13) & ";"

                            End If
                        End If
                        ' Added inside the non-zero check, so only MCs that passed it reach the
                        ' list.
                        MastList.Items.Add(lvItem1)
                    End If
                    rs_Mc.MoveNext()
                Loop
            End If

        End If

        ' Both branches end here, so reportAbort is left True after every call, whether the load
        ' finished or was stopped. DoEvents lets pending UI messages run before the method
        ' returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()

    End Sub

End Class
