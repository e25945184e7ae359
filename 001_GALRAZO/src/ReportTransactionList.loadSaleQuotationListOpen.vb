' Fills a ListView with open sale quotation vouchers dated within the chosen range, one row per
' item line, and keeps running column totals for the footer. Two queries run first: one counts the
' vouchers and one returns the item lines. Both queries union item lines from tran2 with cancelled
' voucher headers from tran1. The loop walks the ordered rows and writes the date, voucher number
' and party only on the first row of each voucher. Optional rows list item parameter details and
' cancelled vouchers. ReportFilters, read by index, sets the date range, the name fields, which
' optional columns appear and which extra rows are written.
Imports ADODB
Imports System.Data.SQLite

Imports VB = Microsoft.VisualBasic

Partial Public Class ReportTransactionList

    ''' <summary>
    ''' Uses ReportFilters as follows: (0) and (1) are the from and to dates, (2) and (3) are the
    ''' master1 column names used for party and item names, and "Y" in (4), (5), (6), (7) or (8)
    ''' turns on, in order, the material centre column, the price and amount columns, the tax number
    ''' column, parameter detail rows and cancelled voucher rows. Throw_Total_Footer collects totals
    ''' by column position, so its slots line up with the columns added here.
    ''' </summary>
    Public Sub loadSaleQuotationListOpen(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Supplies the quantity decimal places and the item price decimal places used when
        ' formatting rows below.
        Dim gCompany As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Const CompDateType_AD As String = CompanyDateTypeAD
        Dim rcnt As Long

        Dim Total As Double
        ' One reusable cell buffer for every row added; indexes 0 to 9 are cleared at the top of
        ' each data row, and the optional columns push at most to index 9.
        Dim Readings(0 To 90) As String
        Dim lvi As ListViewItem

        ' A checked refresh box with ReportReload already True only stops the report and hides the
        ' progress bar, leaving the list as it is. Otherwise ReportReload is set so the next call
        ' takes this branch.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List of Sale Quotation Vouchers Open"

            ' Columns and items are cleared before the layout is rebuilt, because the set of
            ' columns depends on the filters of this run.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()

            ' Starts above any expected voucher code, so the first data row is always treated as
            ' the start of a new voucher.
            Dim tmpCode As Double = "99999999999.99"
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' The tax number column is labelled by country but always filled from the master t10
            ' field through the gstno alias.
            If ReportFilters(6) = "Y" Then
                If Comp_Country <> "India" Then
                    MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            End If

            ' The column order chosen here (date, number, party, tax no, centre, item, qty, unit,
            ' price, amount) must match the order in which the loop fills Readings, or values land
            ' under the wrong headers.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            ' Applied after every column is added, so the stored appearance for this report sees
            ' the full column set.
            LoadApperance("SaleQuotationListOpen", MastList)
            Dim GrandTotal As Double

            Dim reccnt As Long
            Dim srno As Long

            Dim sql As String

            ' Counts distinct voucher codes in the range: each half groups by vchcode, and the
            ' union adds the cancelled tran1 headers. The same voucher type 26 and series 1375
            ' literals appear in every query in this method.
            sql = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 26 & " "
            sql += " and seriescode = 1375  "
            sql += " and dated >= " & funcFormatDateQueryWise(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcFormatDateQueryWise(CDate(ReportFilters(1)), 0, False) & " "
            sql += "  group by vchcode "

            sql += " union all "
            sql += " select vchcode from tran1 where vchtype=" & 26 & " and cancelled<>0"
            sql += " and seriescode = 1375  "
            sql += " and dated >= " & funcFormatDateQueryWise(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcFormatDateQueryWise(CDate(ReportFilters(1)), 0, False) & " "
            sql += "  group by vchcode  ) as v  "

            Dim n1 As New ADODB.Recordset
            n1 = QueryExecutor.RunSqlQueryReturn(sql, 1)
            ' An empty result leaves reccnt at zero, and that zero is then written into every row
            ' Tag.
            If n1.RecordCount > 0 Then
                reccnt = n1.Fields("entryno").Value
            End If


            ' Each tran2 item line reads its voucher's cancelled flag from tran1, so lines of a
            ' cancelled voucher also reach the cancelled branch of the loop.
            sql = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
            ' The party and item name columns are spliced in from ReportFilters(2) and (3), so
            ' those entries must hold column names that exist in master1.
            sql += " (select " & ReportFilters(2) & " from master1 where code in (tran2.v80)) as partyName,"
            sql += " (select " & ReportFilters(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            sql += " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            sql += "   (select t10 from master1 where code = tran2.v80) as gstno,"
            sql += " v1  as qty , v43 as price,v151  as amount"
            sql += " from tran2 "
            sql += " where trantype=1  and vchtype=" & 26 & ""
            sql += " and seriescode = 1375  "
            sql += " and dated >= " & funcFormatDateQueryWise(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcFormatDateQueryWise(CDate(ReportFilters(1)), 0, False) & " "
            ' The tran1 half supplies one header row per cancelled voucher, with zero item fields,
            ' so that cancelled vouchers can be listed.
            sql += " union all "
            sql += " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "

            sql += " (select " & ReportFilters(2) & " from master1 where code=tran1.v1) as partyName,"
            sql += " '0' as itemName ,0 as unit,"
            sql += " (select name from master1 where code=tran1.v2) as MC,"
            sql += "   (select t10 from master1 where code = tran1.v1) as gstno,"
            sql += " 0 as qty , 0 as price,0  as amount"
            sql += " from tran1 "
            sql += " where vchtype=" & 26 & "  and cancelled<>0 "
            sql += " and seriescode = 1375  "
            sql += " and dated >= " & funcFormatDateQueryWise(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcFormatDateQueryWise(CDate(ReportFilters(1)), 0, False) & " "

            ' The ORDER BY applies to the whole union. Rows sharing dated, vchno and vchcode come
            ' out next to each other, which the first-row check on tmpCode in the loop relies on.
            sql += "  order by dated,vchno,vchcode "

            Dim n As New ADODB.Recordset
            n = QueryExecutor.RunSqlQueryReturn(sql, 1)


            Dim oldvchcode As String

            Dim BunitName As String

            oldvchcode = ""

            ' Called before any row is read, because the loop adds into Throw_Total_Footer slots.
            Set_FooterArray_NULL(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, _
                                 Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' For the AD date type the helper formatter is used. Any other type prints the dates
            ' as dd-MM-yyyy.
            If Comp_CompanyDateType = CompDateType_AD Then
                Lbl_Header5.Text = "From : " & funcFormatDate(ReportFilters(0)) & " To : " & funcFormatDate(ReportFilters(1))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & _
                  " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If


            ' Starting at 1 makes the bar reach exactly 100 on the last row. For example, with 50
            ' rows the first row shows 2 and the fiftieth shows 100.
            rcnt = 1

            Dim mastercode1 As Double
            While Not (n.EOF = True)
                ' reportAbort is a shared flag that other code can set during DoEvents. Exiting
                ' here leaves the rows already added in the list.
                If reportAbort = True Then
                    Exit Sub
                End If
                PrgressBar.Value = (rcnt / n.RecordCount) * 100
                rcnt = rcnt + 1

                ' Only slots 0 to 9 are reset, which covers every index the data row can reach
                ' with all optional columns on.
                Readings(0) = ""
                Readings(1) = ""
                Readings(2) = ""
                Readings(3) = ""
                Readings(4) = ""
                Readings(5) = ""
                Readings(6) = ""
                Readings(7) = ""
                Readings(8) = ""
                Readings(9) = ""
                Total = 0

                ' A zero cancel value marks a live voucher line. Any other value goes to the
                ' cancelled branch further down.
                If n.Fields.Item("cancel").Value = 0 Then

                    ' Voucher-level cells are filled only when vchcode differs from the previous
                    ' row. Later lines of the same voucher get blank header cells, so each voucher
                    ' shows its date and number once.
                    If tmpCode <> n.Fields.Item("vchcode").Value Then
                        ' srno counts live vouchers only, one per new vchcode; cancelled rows
                        ' never advance it.
                        srno = srno + 1

                        If Comp_CompanyDateType = CompDateType_AD Then
                            Readings(0) = funcFormatDate(n.Fields.Item("dated").Value)
                        Else
                            Readings(0) = Format((n.Fields.Item("dated").Value), "dd-MM-yyyy")
                        End If

                        Readings(1) = Trim(n.Fields.Item("vchno").Value)
                        ' Total is used as the next column index from here on, not as a sum. It
                        ' starts at 2, the party column.
                        Total = 2

                        ' A null party name becomes an empty cell, so the column positions still
                        ' move on by one.
                        If Not IsDBNull(n.Fields.Item("partyName").Value) Then
                            Readings(Total) = n.Fields.Item("partyName").Value
                            Total = Total + 1
                        Else
                            Readings(Total) = ""
                            Total = Total + 1
                        End If
                        ' Skipping this when the filter is off keeps the cells in step with the
                        ' columns added above.
                        If ReportFilters(6) = "Y" Then
                            If IsDBNull(n.Fields.Item("gstno").Value) Then
                                Readings(Total) = ""
                                Total = Total + 1
                            Else
                                Readings(Total) = n.Fields.Item("gstno").Value
                                Total = Total + 1
                            End If
                        End If
                        If ReportFilters(4) = "Y" Then
                            Readings(Total) = n.Fields.Item("MC").Value
                            Total = Total + 1
                        End If
                    Else
                        ' Continuation lines of a voucher blank the first three cells. Total is
                        ' moved past the optional tax and centre cells, so the item name still
                        ' lands in its own column.
                        Readings(0) = ""
                        Readings(1) = ""
                        Readings(2) = ""
                        Total = 3
                        If ReportFilters(6) = "Y" Then
                            Readings(Total) = " "
                            Total = Total + 1
                        End If
                        If ReportFilters(4) = "Y" Then
                            Readings(Total) = " "
                            Total = Total + 1
                        End If
                    End If

                    ' Saved after the header check, so the next row is compared against this
                    ' voucher.
                    tmpCode = n.Fields.Item("vchcode").Value
                    Readings(Total) = n.Fields.Item("itemName").Value
                    Total = Total + 1
                    ' Quantities are shown and totalled as absolute values. For example, -5
                    ' displays as 5 and adds 5 to the footer. Zero goes to the Else branch and
                    ' adds 0.
                    If n.Fields.Item("qty").Value > 0 Then
                        Readings(Total) = funcNumberFormat(n.Fields.Item("qty").Value, gCompany.QtyDecimal)
                        ' The footer slot is indexed by the same Total as the cell, so with tax
                        ' and centre columns on, the quantity total sits in slot 6, and with both
                        ' off it sits in slot 4.
                        If Len(Trim(Throw_Total_Footer(Total))) = 0 Then Throw_Total_Footer(Total) = 0
                        Throw_Total_Footer(Total) = roundNumer(CDbl(Throw_Total_Footer(Total)) + CDbl(n.Fields.Item("qty").Value), 2)
                        Total = Total + 1
                    Else
                        Readings(Total) = funcNumberFormat(n.Fields.Item("qty").Value * -1, gCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Total))) = 0 Then Throw_Total_Footer(Total) = 0
                        Throw_Total_Footer(Total) = roundNumer(CDbl(Throw_Total_Footer(Total)) + CDbl(n.Fields.Item("qty").Value * -1), 2)
                        Total = Total + 1
                    End If
                    ' The unit column holds the master code of the item's v1 field, turned into a
                    ' name here.
                    Readings(Total) = MasterData.MasterCode2Name(n.Fields.Item("unit").Value)
                    Total = Total + 1

                    If ReportFilters(5) = "Y" Then
                        ' Price is rounded to the item price decimals and amount to the currency
                        ' decimals. The running amount total is rounded to 2 places after each
                        ' addition.
                        Readings(Total) = roundNumer(n.Fields.Item("price").Value, gCompany.ItemPriceDecimal)
                        Total = Total + 1
                        Readings(Total) = roundNumer(n.Fields.Item("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Total))) = 0 Then Throw_Total_Footer(Total) = 0
                        Throw_Total_Footer(Total) = roundNumer(CDbl(Throw_Total_Footer(Total)) + CDbl(n.Fields.Item("amount").Value), 2)
                        Total = Total + 1
                    End If

                    ' Index 91 still creates cells past the visible columns, but only as many as
                    ' the list has columns are shown.
                    lvi = New ListViewItem(Readings)
                    ' The Tag packs vchcode, series code, voucher type 26, the voucher ordinal
                    ' srno and the voucher count reccnt, each followed by a semicolon. Code that
                    ' reads the Tag must split it in that order.
                    lvi.Tag = n.Fields.Item("Vchcode").Value & ";" & n.Fields.Item("SeriesCode").Value & ";" & 26 & ";" & srno & ";" & reccnt & ";"

                    MastList.Items.Add(lvi)

                    ' Parameter detail rows are written straight after the item line they belong
                    ' to, so they appear beneath it in the list.
                    If ReportFilters(7) = "Y" Then

                        'Write Tranitem Param details
                        Dim ipc As MasterConfig.udtMasterItemGrp
                        Dim sqlit As String
                        Dim NumberofParam, tmpNumberofParams, maxparammumber As Object
                        Dim P1 As Object
                        Dim itemCode As Long
                        ' Loads the settings of the item's parent group. A ParameterConfigType of
                        ' 0 selects the parameterconfig row with itemgrpcode -1. Any other value
                        ' selects the row for the item's own parent group.
                        ipc = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(n.Fields("mastercode1").Value))
                        If ipc.ParameterConfigType = 0 Then
                            sqlit = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            sqlit = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & n.Fields("mastercode1").Value & ")"
                        End If
                        Dim pm1 As New ADODB.Recordset
                        pm1 = QueryExecutor.RunSqlQueryReturn(sqlit, 1)
                        ' Each matching parameterconfig row starts a fresh block, and Readings 0
                        ' to 8 are cleared before the block is built.
                        While (pm1.EOF = False)
                            Readings(0) = ""
                            Readings(1) = ""
                            Readings(2) = ""
                            Readings(3) = ""
                            Readings(4) = ""
                            Readings(5) = ""
                            Readings(6) = ""
                            Readings(7) = ""
                            Readings(8) = ""
                            NumberofParam = pm1.Fields("numberofparameter").Value

                            Dim sqlQuery As String
                            ' Fetches the parameter values and main quantity recorded for this
                            ' item on this voucher. The unit name is found through the item's v1
                            ' code. The same date range is applied again.
                            sqlQuery = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & n.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & n.Fields("mastercode1").Value & ""
                            sqlQuery = sqlQuery & " and vchcode=" & n.Fields.Item("Vchcode").Value & " and vchtype=" & 26 & " "
                            sqlQuery = sqlQuery & " and dated >= " & funcFormatDateQueryWise(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcFormatDateQueryWise(CDate(ReportFilters(1)), 0, False) & " "

                            Dim n11 As New ADODB.Recordset
                            n11 = QueryExecutor.RunSqlQueryReturn(sqlQuery, 1)
                            ' The green caption row is added only when at least one detail row
                            ' exists, so items without recorded parameters add nothing.
                            If (n11.RecordCount > 0) Then
                                Readings(0) = ""
                                Readings(1) = ""
                                Readings(2) = ""
                                Total = 3
                                If ReportFilters(6) = "Y" Then
                                    Readings(Total) = " "
                                    Total = Total + 1
                                End If
                                If ReportFilters(4) = "Y" Then
                                    Readings(Total) = " "
                                    Total = Total + 1
                                End If
                                ' The caption sits in the item name column. The padding after it
                                ' is decided by the material centre filter, not by the price
                                ' filter.
                                Readings(Total) = "***** Parameters wise details *****"
                                Total = Total + 1
                                Readings(Total) = ""
                                Total = Total + 1
                                Readings(Total) = ""
                                Total = Total + 1
                                If ReportFilters(4) = "Y" Then
                                    Readings(Total) = ""
                                    Total = Total + 1
                                    Readings(Total) = ""
                                End If
                                lvi = New ListViewItem(Readings)
                                lvi.ForeColor = Color.Green
                                MastList.Items.Add(lvi)

                                ' One chocolate-coloured row is added per recorded parameter
                                ' combination, with blanks in the leading cells so the text lines
                                ' up under the item name.
                                While (n11.EOF = False)
                                    Readings(0) = ""
                                    Readings(1) = ""
                                    Readings(2) = ""
                                    Total = 3
                                    If ReportFilters(6) = "Y" Then
                                        Readings(Total) = " "
                                        Total = Total + 1
                                    End If
                                    If ReportFilters(4) = "Y" Then
                                        Readings(Total) = " "
                                        Total = Total + 1
                                    End If

                                    ' Both branches build the same text. The negative branch
                                    ' multiplies mainqty by -1, so the quantity always prints as a
                                    ' positive number. For example, -2.456 prints as 2.46.
                                    If n11.Fields("mainqty").Value >= 0 Then
                                        'fetch label of parameters
                                        If NumberofParam = 1 Then
                                            ' NumberofParam, from the config row, decides how many
                                            ' of p1 to p5 appear. Each label is followed by the
                                            ' name of the matching paraN code. A value outside 1
                                            ' to 5 leaves this cell unset.
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 2 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 3 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , P3(" & pm1.Fields("p3").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para3").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 4 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , P3(" & pm1.Fields("p3").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para3").Value) _
                              & " , P4(" & pm1.Fields("p4").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para4").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 5 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , P3(" & pm1.Fields("p3").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para3").Value) _
                              & " , P4(" & pm1.Fields("p4").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para4").Value) _
                              & " , P5(" & pm1.Fields("p5").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para5").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        End If
                                    Else
                                        'fetch label of parameters
                                        If NumberofParam = 1 Then
                                            ' Same layout as the non-negative branch, with the
                                            ' quantity sign flipped before rounding.
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value * -1, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 2 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value * -1, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 3 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , P3(" & pm1.Fields("p3").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para3").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value * -1, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 4 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , P3(" & pm1.Fields("p3").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para3").Value) _
                              & " , P4(" & pm1.Fields("p4").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para4").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value * -1, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        ElseIf NumberofParam = 5 Then
                                            Readings(Total) = "P1(" & pm1.Fields("p1").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para1").Value) _
                              & " , P2(" & pm1.Fields("p2").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para2").Value) _
                              & " , P3(" & pm1.Fields("p3").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para3").Value) _
                              & " , P4(" & pm1.Fields("p4").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para4").Value) _
                              & " , P5(" & pm1.Fields("p5").Value & ")" + " : " + MasterData.MasterParameterCode2Name(n11.Fields.Item("para5").Value) _
                              & " , Qty : " & roundNumer(n11.Fields.Item("mainqty").Value * -1, 2) & "(" & n11.Fields("munit").Value & ")"
                                            Total = Total + 1
                                        End If
                                    End If

                                    ' Blanks fill the quantity and unit cells of detail rows. With
                                    ' prices on, two more blanks cover the price and amount cells.
                                    Readings(Total) = ""
                                    Total = Total + 1
                                    Readings(Total) = ""
                                    Total = Total + 1
                                    If ReportFilters(5) = "Y" Then
                                        Readings(Total) = ""
                                        Total = Total + 1
                                        Readings(Total) = ""
                                    End If

                                    lvi = New ListViewItem(Readings)
                                    lvi.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvi)

                                    ' Advances the details cursor. The cursor is closed after the
                                    ' loop whether or not any rows were read.
                                    n11.MoveNext()
                                End While
                            End If
                            n11.Close()

                            ' Moves to the next configuration row. With the global -1 group or a
                            ' parent group holding several config rows, the detail rows are
                            ' written again for each config row.
                            pm1.MoveNext()
                        End While
                        pm1.Close()
                    End If



                Else
                    ' Cancelled vouchers are listed only when ReportFilters(8) is "Y". Otherwise
                    ' the row is skipped, with no cells written and no totals changed.
                    If ReportFilters(8) = "Y" Then

                        If Comp_CompanyDateType = CompDateType_AD Then
                            Readings(0) = funcFormatDate(n.Fields.Item("dated").Value)
                        Else
                            Readings(0) = Format((n.Fields.Item("dated").Value), "dd-MM-yyyy")
                        End If
                        Readings(1) = Trim(n.Fields.Item("vchno").Value)
                        ' The word "Cancelled" goes in the party column. Five blank cells follow,
                        ' as a fixed count, whatever the tax and centre filters are set to.
                        Readings(2) = "Cancelled"
                        Total = 3
                        Readings(Total) = ""
                        Total = Total + 1
                        Readings(Total) = ""
                        Total = Total + 1
                        Readings(Total) = ""
                        Total = Total + 1
                        Readings(Total) = ""
                        Total = Total + 1
                        Readings(Total) = ""
                        Total = Total + 1
                        If ReportFilters(5) = "Y" Then
                            Readings(Total) = ""
                            Total = Total + 1
                            Readings(Total) = ""
                            Total = Total + 1
                        End If
                        ' Cancelled rows get no Tag and add nothing to the footer totals.
                        lvi = New ListViewItem(Readings)
                        lvi.ForeColor = Color.Chocolate
                        MastList.Items.Add(lvi)

                    End If
                End If

                n.MoveNext()
            End While

            ' After the list is filled, the same flags are set as in the refresh branch, and the
            ' progress bar is hidden.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If

    End Sub


End Class
