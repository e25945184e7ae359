' Builds a voucher list report in a ListView for a fixed voucher type and series within the date
' range held in ReportFilters(0) and ReportFilters(1), with columns chosen by the "Y" flags in
' ReportFilters(4) to ReportFilters(8). One query unions item lines from tran2 with cancelled
' headers from tran1, ordered so each voucher's lines are adjacent, and the loop turns every row
' into a ListView item. The previous voucher code is remembered so only the first line of a
' voucher repeats its date, number and party. Quantity and amount totals go into
' Throw_Total_Footer at the same index as their column. Optional rows under each line list item
' parameter details. ReportReload, RefreshReport and the AppGlobals abort flags decide whether a
' call rebuilds the list or only stops and hides the progress bar.
Partial Public Class ReportTransactionList

    Sub loadPurchQuotationListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpentercnt As Long
        Dim objGeneralConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim objInventoryConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Const CompanyDateType_AC As String = CompanyDateTypeAD
        ' A second call after a load has set ReportReload, made while RefreshReport is ticked,
        ' does not rebuild anything: it raises the shared abort flags so a loop already running in
        ' this method stops at its next row, then hides the progress bar.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the bar hidden before control returns to the
            ' caller.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        Dim VchSeries As String = -1
        If objGeneralConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rsCheck As ADODB.Recordset
            rsCheck = New ADODB.Recordset
            rsCheck.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim TagSeriesQuery As String = "select top 1 p1 from master1  where mastertype=51 and code =" & objGeneralConfig.GeneralDetails.TagSeriesGroup & " "
            rsCheck = QueryExecutor.RunSqlQueryReturn(TagSeriesQuery, 1)
            If rsCheck.RecordCount > 0 Then
                VchSeries = rsCheck.Fields("p1").Value
            End If
        End If

        ' Setting this ByRef flag is what makes the next call take the early-exit branch above
        ' while RefreshReport is checked.
        ReportReload = True
        Dim Price As Double
        LableHading.Text = "List of Purchase Quotation Vouchers Open"
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()
        ' Price holds the vchcode of the previous row, not a price. It starts at this large value
        ' so the first row compares unequal to it, unless some vchcode equals it, and is treated
        ' as the start of a new voucher.
        Price = "99999999999.99"
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' Columns are added in the same order that the loop later fills Filter with index m, so
        ' the flag checks here and in the loop must stay in step. With flags 6 and 4 both "Y" the
        ' layout is Date 0, Vch No 1, Party 2, GST/TIN 3, Material Centre 4, Item 5, Qty 6, Unit
        ' 7, Price 8, Amount 9.
        If ReportFilters(6) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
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

        ' Column preferences saved under this report key are applied after the default columns
        ' exist, so they act on the full column set.
        SetTranListColumnsPreference("PurchQuotationListOpen", MastList)

        ' Filter is reused for every ListView row and reset only in part before each row. Any
        ' column a branch does not set explicitly keeps the text from the previous row.
        Dim Filter(90) As String
        Dim m As Double
        Dim VchCount As Long = 0
        Dim ReportRowCount As Long = 0
        Dim rs As ADODB.Recordset
        Dim SqlQuery As String

        ' VchCount adds the number of distinct voucher codes among tran2 item lines to the number
        ' of distinct cancelled voucher codes in tran1, using the same type, series and date
        ' bounds. It is only stored in each row's Tag, alongside ReportRowCount.
        SqlQuery = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " & " and vchtype=" & 27 & " "
        SqlQuery = SqlQuery & " and seriescode = 1485  "
        SqlQuery = SqlQuery & " and dated >= " & Date2StrQuery(CDate(ReportFilters(0)), 0, False) & _
                              "  and dated <= " & Date2StrQuery(CDate(ReportFilters(1)), 0, False) & " "
        SqlQuery = SqlQuery & "  group by vchcode  "
        SqlQuery = SqlQuery & " union all "
        SqlQuery = SqlQuery & " select vchcode from tran1 where vchtype=" & 27 & " and cancelled<>0"
        SqlQuery = SqlQuery & " and seriescode = 1485  "
        SqlQuery = SqlQuery & " and dated >= " & Date2StrQuery(CDate(ReportFilters(0)), 0, False) & _
                              "  and dated <= " & Date2StrQuery(CDate(ReportFilters(1)), 0, False) & " "
        SqlQuery = SqlQuery & "  group by vchcode ) as v  "
        rs = New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
        If rs.RecordCount > 0 Then
            VchCount = rs.Fields("entryno").Value
        End If
        ' The first half returns one row per tran2 item line. It looks up the cancelled flag of
        ' the line's voucher in tran1 and resolves party, item, unit, material centre and GST text
        ' from master1. ReportFilters(2) and ReportFilters(3) are inserted as the column
        ' expression selected for party and item names.
        SqlQuery = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  "
        SqlQuery = SqlQuery & " (select " & ReportFilters(2) & " from master1 where code in (tran2.v80)) as partyName,"
        SqlQuery = SqlQuery & " (select " & ReportFilters(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        SqlQuery = SqlQuery & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        SqlQuery = SqlQuery & "    (select t10 from master1 where code = tran2.v80) as gstno,"
        SqlQuery = SqlQuery & " v1  as qty , v43 as price,v151  as amount"
        SqlQuery = SqlQuery & " from tran2 "
        SqlQuery = SqlQuery & " where trantype=1 " & " and vchtype=" & 27 & ""
        SqlQuery = SqlQuery & " and seriescode = 1485  "
        SqlQuery = SqlQuery & " and dated >= " & Date2StrQuery(CDate(ReportFilters(0)), 0, False) & _
                          "  and dated <= " & Date2StrQuery(CDate(ReportFilters(1)), 0, False) & " "
        SqlQuery = SqlQuery & " union all "
        ' The second half supplies one row per cancelled tran1 voucher. It uses zero placeholders
        ' for item, unit and amounts so both halves share the same column list for the union.
        SqlQuery = SqlQuery & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
        SqlQuery = SqlQuery & " (select " & ReportFilters(2) & " from master1 where code=tran1.v1) as partyName,"
        SqlQuery = SqlQuery & " '0' as itemName ,0 as unit,"
        SqlQuery = SqlQuery & " (select name from master1 where code=tran1.v2) as MC,"
        SqlQuery = SqlQuery & "   (select t10 from master1 where code = tran1.v1) as gstno,"
        SqlQuery = SqlQuery & " 0 as qty , 0 as price,0  as amount"
        SqlQuery = SqlQuery & " from tran1 "
        SqlQuery = SqlQuery & " where vchtype=" & 27 & " and cancelled<>0  "
        SqlQuery = SqlQuery & " and seriescode = 1485  "
        SqlQuery = SqlQuery & " and dated >= " & Date2StrQuery(CDate(ReportFilters(0)), 0, False) & _
                          "  and dated <= " & Date2StrQuery(CDate(ReportFilters(1)), 0, False) & " "
        ' Ordering by date, then voucher number, then vchcode keeps all lines of one voucher
        ' together. The Price comparison in the loop depends on this to blank the repeated header
        ' columns.
        SqlQuery = SqlQuery & "  order by dated,vchno,vchcode "
        Dim rsList As New ADODB.Recordset
        rsList = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)
        Dim MyLvw As ListViewItem
        Dim QuerySelect As String
        Dim myRS As ADODB.Recordset
        Dim ParaType As Object
        Dim ParaRS As ADODB.Recordset
        Dim ParaQuery As String


        Dim PQbyPO As String = ""

        Call loadReportHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Lbl_Header5 is set after the shared header and footer text is loaded, so this period
        ' text is what the label holds when the method finishes. The AD date type uses as_Date;
        ' any other type uses the fixed dd-MM-yyyy format.
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AC Then
            Lbl_Header5.Text = "From : " & as_Date(CType(ReportFilters(0), Date)) & " To : " & as_Date(CType(ReportFilters(1), Date))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' tmpentercnt counts rows from 1 for the progress bar. With 50 rows the bar reads 2 on the
        ' first row and 100 on the last.
        tmpentercnt = 1

        While Not rsList.EOF
            ' An abort raised by another call stops the loop at once. The rows added so far stay
            ' in the list and the progress bar is left as it is.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            PrgressBar.Value = (tmpentercnt / rsList.RecordCount) * 100
            tmpentercnt = tmpentercnt + 1

            Filter(0) = ""
            Filter(1) = ""
            Filter(2) = ""
            Filter(3) = ""
            Filter(4) = ""
            Filter(5) = ""
            Filter(6) = ""
            Filter(7) = ""
            Filter(8) = ""
            Filter(9) = ""
            m = 0

            ' A cancel value of zero marks a live voucher, whose line is shown with item details.
            ' Any other value means a cancelled voucher, which is shown only when ReportFilters(8)
            ' is "Y".
            If rsList.Fields("cancel").Value = 0 Then
                ' Only the first line of a voucher fills date, number, party, GST and material
                ' centre, and only that line increments ReportRowCount. ReportRowCount therefore
                ' counts vouchers, not lines.
                If Price <> rsList.Fields("vchcode").Value Then
                    ReportRowCount = ReportRowCount + 1
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AC Then
                        Filter(0) = as_Date(CType(rsList.Fields("dated").Value, Date))
                    Else
                        Filter(0) = Format((rsList.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    Filter(1) = Trim(rsList.Fields("vchno").Value)
                    ' A party lookup that finds no master1 row yields DBNull, which is shown as an
                    ' empty cell.
                    If Not IsDBNull(rsList.Fields("partyName").Value) Then
                        Filter(2) = rsList.Fields("partyName").Value
                    Else
                        Filter(2) = ""
                    End If
                    m = 3
                    If ReportFilters(6) = "Y" Then
                        If IsDBNull(rsList.Fields("gstno").Value) Then
                            Filter(m) = ""
                            m = m + 1
                        Else
                            Filter(m) = rsList.Fields("gstno").Value
                            m = m + 1
                        End If
                    End If

                    If ReportFilters(4) = "Y" Then
                        Filter(m) = rsList.Fields("MC").Value.ToString()
                        m = m + 1
                    End If
                Else
                    Filter(0) = ""
                    Filter(1) = ""
                    Filter(2) = ""
                    m = 3
                    If ReportFilters(6) = "Y" Then
                        Filter(m) = " "
                        m = m + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        Filter(m) = " "
                        m = m + 1
                    End If
                End If
                ' The current vchcode is remembered so the next row can tell whether it continues
                ' this voucher.
                Price = rsList.Fields("vchcode").Value
                Filter(m) = rsList.Fields("itemName").Value
                m = m + 1

                ' Quantities are shown and totalled as magnitudes. A line of -5 displays 5 and
                ' adds 5 to the footer, and zero falls into the else branch unchanged.
                If rsList.Fields("qty").Value > 0 Then
                    Filter(m) = L2Str(rsList.Fields("qty").Value, objInventoryConfig.QtyDecimal)
                    ' A blank footer cell is first set to "0" because CDbl on an empty string
                    ' throws. The running total is then rounded to 2 decimals on every addition,
                    ' whatever QtyDecimal is.
                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = CType(0, String)
                    End If
                    Throw_Total_Footer(m) = N2Str(CDbl(Throw_Total_Footer(m)) + CDbl(rsList.Fields("qty").Value), 2)
                    m = m + 1
                Else
                    Filter(m) = L2Str((rsList.Fields("qty").Value * -1), objInventoryConfig.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = CType(0, String)
                    End If
                    Throw_Total_Footer(m) = N2Str(CDbl(Throw_Total_Footer(m)) + CDbl(rsList.Fields("qty").Value * -1), 2)
                    m = m + 1
                End If

                ' The unit column shows the name of the master code held in the item's v1 field,
                ' resolved through MasterData.
                Filter(m) = MasterData.MasterCode2Name(rsList.Fields("unit").Value)
                m = m + 1
                If ReportFilters(5) = "Y" Then

                    Filter(m) = N2Str(rsList.Fields("price").Value, objInventoryConfig.ItemPriceDecimal)
                    m = m + 1

                    ' Amount uses the currency decimal places for display. Unlike quantity, it is
                    ' added to the footer with its sign, rounded to 2 decimals.
                    Filter(m) = N2Str(rsList.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then
                        Throw_Total_Footer(m) = CType(0, String)
                    End If
                    Throw_Total_Footer(m) = N2Str(CDbl(Throw_Total_Footer(m)) + CDbl(rsList.Fields("amount").Value), 2)
                    m = m + 1
                End If


                MyLvw = New ListViewItem(Filter)
                ' The Tag packs vchcode, series code, voucher type, this voucher's ordinal and the
                ' voucher count as semicolon-terminated fields. Only the item row carries it;
                ' parameter rows added below have no Tag.
                MyLvw.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";" & 27 & ";" & ReportRowCount & ";" & VchCount & ";"
                MastList.Items.Add(MyLvw)

                If ReportFilters(7) = "Y" Then

                    Dim ItemGrp As MasterConfig.udtMasterItemGrp
                    ' The parameter configuration is chosen by the item's parent group. A group
                    ' whose ParameterConfigType is 0 reads the parameterconfig rows keyed -1;
                    ' otherwise it reads the rows for the item's own parent group.
                    ItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsList.Fields("mastercode1").Value))

                    If ItemGrp.ParameterConfigType = 0 Then
                        QuerySelect = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        QuerySelect = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")"
                    End If

                    ParaRS = New ADODB.Recordset
                    ParaRS = QueryExecutor.RunSqlQueryReturn(QuerySelect, 1)

                    ' Each configuration row triggers a lookup of this item's parameter details on
                    ' this voucher within the report dates. A green heading row is added only when
                    ' that lookup finds something.
                    While Not ParaRS.EOF
                        Filter(0) = ""
                        Filter(1) = ""
                        Filter(2) = ""
                        Filter(3) = ""
                        Filter(4) = ""
                        Filter(5) = ""
                        Filter(6) = ""
                        Filter(7) = ""
                        Filter(8) = ""
                        ' numberofparameter decides how many P labels, from one to five, appear in
                        ' each detail row. Any other value leaves the text cell blank, because the
                        ' empty-string assignment after the branch fills it.
                        ParaType = ParaRS.Fields("numberofparameter").Value
                        ParaQuery = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsList.Fields("mastercode1").Value & ""
                        ParaQuery = ParaQuery & " and vchcode=" & rsList.Fields("Vchcode").Value & " and vchtype=" & 27 & ""
                        ParaQuery = ParaQuery & " and dated >= " & Date2StrQuery(CDate(ReportFilters(0)), 0, False) & _
                                    "  and dated <= " & Date2StrQuery(CDate(ReportFilters(1)), 0, False) & " "
                        myRS = New ADODB.Recordset
                        myRS = QueryExecutor.RunSqlQueryReturn(ParaQuery, 1)
                        If myRS.RecordCount > 0 Then
                            Filter(0) = ""
                            Filter(1) = ""
                            Filter(2) = ""
                            m = 3
                            If ReportFilters(6) = "Y" Then
                                Filter(m) = " "
                                m = m + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                Filter(m) = " "
                                m = m + 1
                            End If
                            ' The heading sits in the item name column, using the same m offsets
                            ' as the item row so it lines up under that heading.
                            Filter(m) = "***** Parameters wise details *****"
                            m = m + 1
                            Filter(m) = ""
                            m = m + 1
                            Filter(m) = ""
                            m = m + 1
                            If ReportFilters(5) = "Y" Then
                                Filter(m) = ""
                                m = m + 1

                                Filter(m) = ""
                            End If
                            MyLvw = New ListViewItem(Filter)
                            MyLvw.ForeColor = Color.Green
                            MastList.Items.Add(MyLvw)
                            While Not myRS.EOF
                                Filter(0) = ""
                                Filter(1) = ""
                                Filter(2) = ""
                                m = 3
                                If ReportFilters(6) = "Y" Then
                                    Filter(m) = " "
                                    m = m + 1
                                End If
                                If ReportFilters(4) = "Y" Then
                                    Filter(m) = " "
                                    m = m + 1
                                End If
                                ' The parameter quantity is shown as a magnitude with 2 decimals,
                                ' followed by the item's unit name from the munit subquery. A
                                ' mainqty of -3 appears as "Qty : 3.00(unit)".
                                If myRS.Fields("mainqty").Value >= 0 Then
                                    If ParaType = 1 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 2 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 3 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , P3(" & ParaRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para3").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 4 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , P3(" & ParaRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para3").Value) _
                                                    & " , P4(" & ParaRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para4").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 5 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , P3(" & ParaRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para3").Value) _
                                                    & " , P4(" & ParaRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para4").Value) _
                                                    & " , P5(" & ParaRS.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para5").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    End If
                                Else
                                    If ParaType = 1 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value * -1, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 2 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value * -1, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 3 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , P3(" & ParaRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para3").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value * -1, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 4 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , P3(" & ParaRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para3").Value) _
                                                    & " , P4(" & ParaRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para4").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value * -1, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    ElseIf ParaType = 5 Then
                                        Filter(m) = "P1(" & ParaRS.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para1").Value) _
                                                    & " , P2(" & ParaRS.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para2").Value) _
                                                    & " , P3(" & ParaRS.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para3").Value) _
                                                    & " , P4(" & ParaRS.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para4").Value) _
                                                    & " , P5(" & ParaRS.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(myRS.Fields("para5").Value) _
                                                    & " , Qty : " & N2Str(myRS.Fields("mainqty").Value * -1, 2) & "(" & myRS.Fields("munit").Value & ")"
                                        m = m + 1
                                    End If
                                End If
                                ' The blank cells after the parameter text cover the Qty and Unit
                                ' columns, and the two conditional ones cover Price and Amount.
                                ' Each detail row therefore has the same number of cells as the
                                ' columns in use.
                                Filter(m) = ""
                                m = m + 1
                                Filter(m) = ""
                                m = m + 1
                                If ReportFilters(5) = "Y" Then
                                    Filter(m) = ""
                                    m = m + 1

                                    Filter(m) = ""
                                    m = m + 1
                                End If
                                MyLvw = New ListViewItem(Filter)
                                MyLvw.ForeColor = Color.Chocolate
                                MastList.Items.Add(MyLvw)
                                myRS.MoveNext()
                            End While
                        End If
                        ParaRS.MoveNext()
                    End While
                End If
            Else
                ' A cancelled voucher shows its date and number with "Cancelled" in the party
                ' column. The following cells are blanked, and it adds nothing to the footer
                ' totals or to ReportRowCount.
                If ReportFilters(8) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AC Then
                        Filter(0) = as_Date(CType(rsList.Fields("dated").Value, Date))
                    Else
                        Filter(0) = Format((rsList.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    Filter(1) = Trim(rsList.Fields("vchno").Value)
                    Filter(2) = "Cancelled"
                    m = 3
                    Filter(m) = ""
                    m = m + 1
                    Filter(m) = ""
                    m = m + 1
                    Filter(m) = ""
                    m = m + 1
                    Filter(m) = ""
                    m = m + 1
                    Filter(m) = ""
                    m = m + 1
                    If ReportFilters(7) = "Y" Then
                        Filter(m) = ""
                        m = m + 1

                        Filter(m) = ""
                        m = m + 1
                    End If
                    MyLvw = New ListViewItem(Filter)
                    MyLvw.ForeColor = Color.Chocolate
                    MastList.Items.Add(MyLvw)
                End If
            End If
            rsList.MoveNext()
        End While
        ' On normal completion the same shared flags are raised as in the early-exit path, and the
        ' progress bar is hidden and repainted through DoEvents.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
