' Builds an opening stock report grouped by MC (master records with mastertype 11) into a
' ListView, with one row per MC whose summed main quantity is non-zero. For each MC chosen by the
' MC filter, it finds the items with opening entries or transactions under that MC. It then asks
' the database, item by item, for opening quantities and value plus movements dated before the
' report date. It may replace the amount with one worked out by the configured stock valuation
' method. ReportFilters is read by position: 0-2 item filter, 3-5 MC filter, 6 report date, 9-12
' column switches, 13 a switch that adds masterbundle data. Column totals accumulate into
' Throw_Total_Footer, and each row's Tag gets a semicolon-separated drill-down string built from
' the same filters.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class MixReport

    ''' <summary>
    ''' All arguments are ByRef, and ReportReload is written back on the build path. A caller that
    ''' passes the same flag again with RefreshReport checked reaches the abort branch instead of
    ''' rebuilding. AppGlobals.reportAbort must be False on entry for any rows to appear, because
    ''' the MC loop tests it before each MC and the method leaves it True when it returns.
    ''' </summary>
    Sub loadOpeningStockMCWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' These inventory settings decide which voucher types are excluded, which valuation branch
        ' runs, whether valuation runs at all, and which drill-down Tag each row gets.
        Dim udtinvclass As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim SrNo As Long
        ' The report is not rebuilt when a refresh is requested on an already loaded report. The
        ' abort flags are raised and the progress bar hidden, and the shared tail at the end of
        ' the method runs again.
        If ((RefreshReport.Checked) And (ReportReload)) Then
            AppGlobals.tmpentercnt = True
            ' The MC loop of a build checks this flag before each MC, so raising it ends that loop
            ' at the next MC boundary. The per-item loops never test it.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so that the next call with RefreshReport checked takes
            ' the abort branch above.
            ReportReload = True
            LableHading.Text = "MC Wise Opening Stock"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is handed over here. The footer sums built further down add onto
            ' whatever its entries hold at that point, and blank entries are treated as zero.
            Call Re_SetHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Columns are added in a fixed order: Particular, then Main, Alt, Sub and Amount for
            ' each switch at index 9-12 that is "Y". The counter k later fills Temp4 and the
            ' footer in the same order. For example, with only Alt and Amount switched on, Alt
            ' lands in slot 1 and Amount in slot 2.
            MastList.Columns.Add("Particular", 240, HorizontalAlignment.Left)

            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Main Qty.", 150, HorizontalAlignment.Right)
            End If

            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Alt Qty.", 150, HorizontalAlignment.Right)
            End If

            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Sub Qty.", 150, HorizontalAlignment.Right)
            End If

            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            End If

            Call Re_SetHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Header 2 describes the item filter. GROUP shows index 1, while ONE and CATEGORY both
            ' show index 2. Any other filter value leaves the label as Re_SetHeaderFooterLabels
            ' left it.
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

            ' Header 4 describes the MC filter. Unlike the item filter it has no CATEGORY case,
            ' and the SQL built later accepts the same four values.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "All MC"

            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "MC Group : " & ReportFilters(4)

            ElseIf ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(5)

            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header4.Text = "Selected MC"

            End If

            ' The report date at index 6 is shown through ENG2BS when the company date type equals
            ' SysDate. Otherwise CDate parses it and it is shown as dd-MM-yyyy, so index 6 must be
            ' a string CDate can read.
            If AppGlobals.Comp_CompanyDateType = SysDate Then
                Lbl_Header5.Text = "Report Date As On : " & ENG2BS(ReportFilters(6))

            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")

            End If


            Dim ClosingDate As Date = DateAdd(DateInterval.Day, -1, CDate(ReportFilters(6)))
            Dim StkValuationdate As Long = 0
            Dim Sql As String = "Select v10 from config where mastercode=1"
            Dim rsAudit As New ADODB.Recordset
            rsAudit = QueryExecutor.RunSqlQueryReturn(Sql, 1)
            If rsAudit.RecordCount > 0 Then
                StkValuationdate = CLng(rsAudit.Fields("v10").Value)
            End If

            Dim stkvalchoice As Integer = 0
            ' Only the values 0, 1, 2, 3 and 5 select a valuation branch below. Any other value
            ' keeps the amount as ledger amount plus opening value.
            stkvalchoice = udtinvclass.StkValueMethod

            Dim temp_NotVchTypes As String

            ' The two exclusion lists differ only in voucher type 39, which counts toward stock
            ' when the job-work transfer quantity setting is on. The fragment starts with the bare
            ' column name vchtype. That is what lets the subqueries put an alias in front of it,
            ' for example "main." followed by the fragment gives "main.vchtype not in(...)".
            If udtinvclass.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                temp_NotVchTypes = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                temp_NotVchTypes = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' Temp4 has indexes 0 to 7. A row uses slot 0 for the MC name and at most four more
            ' slots for the enabled value columns.
            Dim Temp4(7) As String
            Call SetListHead("OpeningStockMCWise", MastList)

            ' Details view is needed for the columns added above to appear. Full-row select makes
            ' a click anywhere on a row select that row.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim rsmaster1 As ADODB.Recordset
            Dim rsmaster2 As ADODB.Recordset
            Dim rsmaster3 As ADODB.Recordset
            Dim Lsvitm2 As ListViewItem

            Dim Sql1 As String

            ' mastertype 11 picks the MC records. B6 is read for the bin drill-down decision at
            ' the end, and ordering by name puts the rows in alphabetical order.
            Sql1 = "Select Name,Code,B6 from master1 where mastertype=11 "
            If ReportFilters(3) = "ALL" Then

            ElseIf ReportFilters(3) = "GROUP" Then
                ' The appended "-1)" closes the list returned by GetMCGrpCodes, so that text is
                ' expected to end with a comma. For example, "5,7," becomes "in (5,7,-1)", and an
                ' empty result still gives a valid "in (-1)".
                Sql1 = Sql1 & " and parentgrp in (" & GetMCGrpCodes(ReportFilters(4)) & "-1)"

            ElseIf ReportFilters(3) = "ONE" Then
                ' MasterName2Code is given type 11, the same mastertype used for MCs above, to
                ' turn the chosen name into a code.
                Sql1 = Sql1 & " and Code = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "

            ElseIf ReportFilters(3) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC is placed into the SQL as it stands, so it must
                ' already be a comma-separated list of MC codes.
                Sql1 = Sql1 & " and Code in ( " & AppGlobals.TempSelectedMC & ") "

            End If
            Sql1 = Sql1 & " order by name "
            rsmaster1 = New ADODB.Recordset
            rsmaster1 = QueryExecutor.RunSqlQueryReturn(Sql1, 1)


            Dim Value_MainQty As Double
            Dim Value_AltQty As Double
            Dim Value_SubQty As Double
            Dim Value_Amount As Double

            Dim MainOpeningStock As Double
            Dim AltOpeningStock As Double
            Dim SubOpeningStock As Double
            Dim OpeningValue As Double

            Dim Total_MainQty As Double
            Dim Total_AltQty As Double
            Dim Total_SubQty As Double
            Dim Total_Amount As Double

            Dim AvgIssueRate1 As Double
            Dim AvgIssueRate2 As Double
            Dim AvgIssueRate3 As Double
            Dim LedgerAmount As Double

            ' The three rates are reset again for every item before valuation, so one item's rate
            ' never carries over to the next.
            AvgIssueRate1 = 0.0
            AvgIssueRate2 = 0.0
            AvgIssueRate3 = 0.0

            ' SrNo numbers the MCs from 1, so the bar shows SrNo / count,
            ' e.g. 25, 50, 75, 100 for four MCs. The RecordCount check keeps the division away
            ' from zero.
            SrNo = 1
            If rsmaster1.RecordCount > 0 Then
                Do While rsmaster1.EOF = False
                    ' Abort is checked only here, once per MC. An MC whose items are already being
                    ' read is finished before the loop stops.
                    If AppGlobals.reportAbort Then
                        Exit Do
                    End If
                    PrgressBar.Value = CInt((SrNo / rsmaster1.RecordCount) * 100)
                    SrNo = SrNo + 1

                    Temp4(0) = ""
                    Temp4(1) = ""
                    Temp4(2) = ""
                    Temp4(3) = ""
                    Temp4(4) = ""
                    Temp4(5) = ""
                    Temp4(6) = ""

                    ' These totals gather every item of the current MC and become that MC's single
                    ' row, so they are cleared for each MC.
                    Total_MainQty = 0
                    Total_AltQty = 0
                    Total_SubQty = 0
                    Total_Amount = 0

                    ' Lists each distinct item code that has an opening entry under this MC or a
                    ' trantype 1 line in tran2 under it. The same voucher-type exclusions apply,
                    ' and so does the rule that drops any voucher containing a line with
                    ' adjrectype 25 or 8 on vchtype 9 or 2. No date limit is applied here, so an
                    ' item with only later movements is still visited. Its later movements are
                    ' then filtered out by the date test in the per-item query.
                    Sql = "select mastercode1 from (select mastercode1 from masteropnitem where mastercode2=" & rsmaster1.Fields("code").Value & ""
                    Sql = Sql & " union all "
                    Sql = Sql & " select mastercode1 from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode2=" & rsmaster1.Fields("code").Value & " and trantype=1) as v group by mastercode1 order by mastercode1"
                    rsmaster2 = New ADODB.Recordset
                    rsmaster2 = QueryExecutor.RunSqlQueryReturn(Sql, 1)

                    Dim k As Integer

                    Do While rsmaster2.EOF = False
                        Temp4(0) = ""
                        Temp4(1) = ""
                        Temp4(2) = ""
                        Temp4(3) = ""
                        Temp4(4) = ""
                        Temp4(5) = ""
                        Temp4(6) = ""
                        ' With index 13 set to "N", the item's figures come only from
                        ' masteropnitem and tran2. Any other value builds a union that also adds
                        ' masterbundle quantities and amounts.
                        If ReportFilters(13) = "N" Then
                            Sql = "select code,"
                            ' Each correlated sum returns NULL when the item has no matching rows.
                            ' The IsDBNull checks after the query turn those NULLs into zero.
                            Sql = Sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & rsmaster1.Fields("code").Value & ") as MainOpeningStock ,"   'in masteropeningitem table side v1=stockmain,v2=stockalt,v3=stocksub layer query count start here v4=openingvalue
                            Sql = Sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & rsmaster1.Fields("code").Value & ") as AltOpeningStock ,"
                            Sql = Sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & rsmaster1.Fields("code").Value & ") as SubOpeningStock ,"
                            Sql = Sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & rsmaster1.Fields("code").Value & ") as OpeningValue ,"
                            Sql = Sql & " v25 as MRP ,  "
                            Sql = Sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"

                            ' Movements count only when dated strictly before the report date, so
                            ' entries dated on the report date are left out. This subquery also
                            ' drops rectype 16, which the item list query does not.
                            Sql = Sql & " (select sum(main.v145) from tran2 as main where main." & temp_NotVchTypes & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and main.mastercode1=master1.code and main.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and main.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by main.mastercode1) as mainqty, "   ' in tran2 main.v145=qty,main.v146=alt,main.v147=sub,main.v151=ledgeramt

                            Sql = Sql & " (select sum(alt.v146) from tran2 as alt where alt." & temp_NotVchTypes & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and alt.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by alt.mastercode1) as altqty, "

                            Sql = Sql & " (select sum(sub.v147) from tran2 as sub where sub." & temp_NotVchTypes & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and sub.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by sub.mastercode1) as subqty, "

                            Sql = Sql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & temp_NotVchTypes & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and Amt.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by Amt.mastercode1) as tAmt "

                            Sql = Sql & " from master1 "
                            ' mastertype 6 and b18=-1 restrict the row to items, and the code ties
                            ' it to the current item. The item filter is applied again here, so an
                            ' item outside the filter returns no row and adds nothing to the MC's
                            ' totals.
                            Sql = Sql & " where mastertype=6 and b18=-1 and code=" & rsmaster2.Fields("mastercode1").Value & ""
                            If ReportFilters(0) = "ONE" Then
                                ' Single quotes in the name are doubled so the value stays inside
                                ' the SQL literal. A match on either the name or the alias is
                                ' accepted.
                                Sql = Sql & " and (name = '" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or  alias = '" & Replace(CStr(ReportFilters(2)), "'", "''") & "') "

                            ElseIf ReportFilters(0) = "ALL" Then
                                Sql = Sql & " "

                            ElseIf ReportFilters(0) = "GROUP" Then
                                ' Uses the same trailing "-1" pattern as the MC group filter, with
                                ' the code list coming from GetGrpCodes.
                                Sql = Sql & " and (parentgrp in (" & GetGrpCodes(ReportFilters(1)) & "-1)) "

                            ElseIf ReportFilters(0) = "SELECTED" Then
                                Sql = Sql & " and code in (" & AppGlobals.TempSelectedItem & ") "

                            ElseIf ReportFilters(0) = "CATEGORY" Then
                                ' The category name is turned into a code with MasterName2Code
                                ' using type 121. Items are then matched through the
                                ' mastercategory link table.
                                Sql = Sql & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"

                            End If
                            Sql = Sql & " order by name"
                        Else
                            ' The inner union gives up to two rows for the item, one with tran2
                            ' movements and one with masterbundle movements. Both rows carry
                            ' identical opening columns. The outer GROUP BY on those columns
                            ' therefore keeps the opening values once while the movement sums add
                            ' together. For example, an opening of 50 with tran2 main 10 and
                            ' masterbundle main 4 gives one row with MainOpeningStock 50 and
                            ' mainqty 14.
                            Sql = "select code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1)as subqty,sum(tamt1) as tamt from(select code,"
                            Sql = Sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & rsmaster1.Fields("code").Value & ") as MainOpeningStock ,"   'in masteropeningitem table side v1=stockmain,v2=stockalt,v3=stocksub layer query count start here v4=openingvalue
                            Sql = Sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & rsmaster1.Fields("code").Value & ") as AltOpeningStock ,"
                            Sql = Sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & rsmaster1.Fields("code").Value & ") as SubOpeningStock ,"
                            Sql = Sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & rsmaster1.Fields("code").Value & ") as OpeningValue ,"
                            Sql = Sql & " v25 as MRP ,  "
                            Sql = Sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"

                            Sql = Sql & " (select sum(main.v145) from tran2 as main where main." & temp_NotVchTypes & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and main.mastercode1=master1.code and main.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and main.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by main.mastercode1) as mainqty1, "   ' in tran2 main.v145=qty,main.v146=alt,main.v147=sub,main.v151=ledgeramt

                            Sql = Sql & " (select sum(alt.v146) from tran2 as alt where alt." & temp_NotVchTypes & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.mastercode1=master1.code and alt.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and alt.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by alt.mastercode1) as altqty1, "

                            Sql = Sql & " (select sum(sub.v147) from tran2 as sub where sub." & temp_NotVchTypes & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.mastercode1=master1.code and sub.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and sub.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & "group by sub.mastercode1) as subqty1, "

                            Sql = Sql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & temp_NotVchTypes & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and Amt.mastercode1=master1.code and Amt.mastercode2 = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and Amt.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by Amt.mastercode1) as tAmt1 "

                            Sql = Sql & " from master1 "
                            ' In this union form the item must also have v45<>4, a condition the
                            ' "N" form does not add.
                            Sql = Sql & " where mastertype=6 and b18=-1 and v45<>4 and code=" & rsmaster2.Fields("mastercode1").Value & ""
                            If ReportFilters(0) = "ONE" Then
                                Sql = Sql & " and (name = '" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or  alias = '" & Replace(CStr(ReportFilters(2)), "'", "''") & "') "

                            ElseIf ReportFilters(0) = "ALL" Then
                                Sql = Sql & " "

                            ElseIf ReportFilters(0) = "GROUP" Then
                                Sql = Sql & " and (parentgrp in (" & GetGrpCodes(ReportFilters(1)) & "-1)) "

                            ElseIf ReportFilters(0) = "SELECTED" Then
                                Sql = Sql & " and code in (" & AppGlobals.TempSelectedItem & ") "

                            ElseIf ReportFilters(0) = "CATEGORY" Then
                                Sql = Sql & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"

                            End If
                            Sql = Sql & " union all "

                            Sql = Sql & "select code,"
                            Sql = Sql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & rsmaster1.Fields("code").Value & ") as MainOpeningStock ,"
                            Sql = Sql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & rsmaster1.Fields("code").Value & ") as AltOpeningStock ,"
                            Sql = Sql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & rsmaster1.Fields("code").Value & ") as SubOpeningStock ,"
                            Sql = Sql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & rsmaster1.Fields("code").Value & ") as OpeningValue ,"
                            Sql = Sql & " v25 as MRP ,  "
                            Sql = Sql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"

                            ' masterbundle rows are matched by griditemcode and mccode, not by
                            ' mastercode1 and mastercode2. They count only when their vchcode also
                            ' appears in tran2 on a line with rectype other than 16 and trantype
                            ' 1.
                            Sql = Sql & " (select sum(main.mainqty) from masterbundle as main where main." & temp_NotVchTypes & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and main.griditemcode=master1.code and main.mccode = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and main.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by main.griditemcode) as mainqty1, "

                            Sql = Sql & " (select sum(alt.altqty) from masterbundle as alt where alt." & temp_NotVchTypes & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and alt.griditemcode=master1.code and alt.mccode = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and alt.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & "group by alt.griditemcode) as altqty1, "

                            Sql = Sql & " (select sum(sub.subqty) from masterbundle as sub where sub." & temp_NotVchTypes & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and sub.griditemcode=master1.code and sub.mccode = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and sub.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & " group by sub.griditemcode) as subqty1, "

                            Sql = Sql & " (select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & temp_NotVchTypes & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  Amt.griditemcode=master1.code and Amt.mccode = " & rsmaster1.Fields("code").Value & " "
                            Sql = Sql & " and Amt.dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                            Sql = Sql & "group by Amt.griditemcode) as tAmt1 "

                            Sql = Sql & " from master1 "
                            Sql = Sql & " where mastertype=6 and b18=-1 and v45<>4 and code=" & rsmaster2.Fields("mastercode1").Value & ""
                            If ReportFilters(0) = "ONE" Then
                                Sql = Sql & " and (name = '" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or  alias = '" & Replace(CStr(ReportFilters(2)), "'", "''") & "') "

                            ElseIf ReportFilters(0) = "ALL" Then
                                Sql = Sql & " "

                            ElseIf ReportFilters(0) = "GROUP" Then
                                Sql = Sql & " and (parentgrp in (" & GetGrpCodes(ReportFilters(1)) & "-1)) "

                            ElseIf ReportFilters(0) = "SELECTED" Then
                                Sql = Sql & " and code in (" & AppGlobals.TempSelectedItem & ") "

                            ElseIf ReportFilters(0) = "CATEGORY" Then
                                Sql = Sql & " and code in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"

                            End If
                            ' The outer names mainqty, altqty, subqty and tamt match the names the
                            ' "N" form produces. That lets the reading code below handle both
                            ' forms the same way.
                            Sql = Sql & " ) as v group by code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp"

                        End If

                        rsmaster3 = New ADODB.Recordset
                        rsmaster3 = QueryExecutor.RunSqlQueryReturn(Sql, 1)

                        ' Usually one row per item, because the query is pinned to a single item
                        ' code. A row is missing when the item fails the item filter, and the loop
                        ' then adds nothing.
                        Do While rsmaster3.EOF = False
                            Temp4(0) = ""
                            Temp4(1) = ""
                            Temp4(2) = ""
                            Temp4(3) = ""
                            Temp4(4) = ""
                            Temp4(5) = ""
                            Temp4(6) = ""

                            ' A NULL sum means there were no rows of that kind, and it is read as
                            ' zero so the additions below stay numeric.
                            If IsDBNull(rsmaster3.Fields("mainqty").Value) = False Then
                                Value_MainQty = rsmaster3.Fields("mainqty").Value
                            Else
                                Value_MainQty = 0
                            End If
                            If IsDBNull(rsmaster3.Fields("altqty").Value) = False Then
                                Value_AltQty = rsmaster3.Fields("altqty").Value
                            Else
                                Value_AltQty = 0
                            End If
                            If IsDBNull(rsmaster3.Fields("subqty").Value) = False Then
                                Value_SubQty = rsmaster3.Fields("subqty").Value
                            Else
                                Value_SubQty = 0
                            End If
                            If IsDBNull(rsmaster3.Fields("MainOpeningStock").Value) = False Then
                                MainOpeningStock = rsmaster3.Fields("MainOpeningStock").Value
                            Else
                                MainOpeningStock = 0
                            End If
                            If IsDBNull(rsmaster3.Fields("AltOpeningStock").Value) = False Then
                                AltOpeningStock = rsmaster3.Fields("AltOpeningStock").Value
                            Else
                                AltOpeningStock = 0
                            End If
                            If IsDBNull(rsmaster3.Fields("SubOpeningStock").Value) = False Then
                                SubOpeningStock = rsmaster3.Fields("SubOpeningStock").Value
                            Else
                                SubOpeningStock = 0
                            End If
                            If IsDBNull(rsmaster3.Fields("OpeningValue").Value) = False Then
                                OpeningValue = rsmaster3.Fields("OpeningValue").Value
                            Else
                                OpeningValue = 0
                            End If

                            If IsDBNull(rsmaster3.Fields("tAmt").Value) = False Then
                                LedgerAmount = rsmaster3.Fields("tAmt").Value
                            Else
                                LedgerAmount = 0
                            End If

                            ' The closing quantity is opening plus earlier movements. For example,
                            ' an opening of 50 with movements summing to -20 gives 30. The amount
                            ' starts as ledger amount plus opening value, and it stays so unless a
                            ' valuation branch below replaces it.
                            Value_MainQty = MainOpeningStock + Value_MainQty
                            Value_AltQty = AltOpeningStock + Value_AltQty
                            Value_SubQty = SubOpeningStock + Value_SubQty
                            Value_Amount = LedgerAmount + OpeningValue
                            AvgIssueRate1 = 0.0
                            AvgIssueRate2 = 0.0
                            AvgIssueRate3 = 0.0

                            ' Every valuation method below is skipped when
                            ' SeparateStkValuationMethodForItems is on, and the amount then stays
                            ' as ledger plus opening value.
                            If Not udtinvclass.SeparateStkValuationMethodForItems Then


                                Dim tempSql As String = ""
                                If stkvalchoice = 1 Then 'Partywise Monthwise
                                    If ReportFilters(13) = "N" Then
                                        ' TOP 1 with dated descending picks the single most recent
                                        ' vchtype 2 line for this item and MC before the report
                                        ' date.
                                        tempSql = "select top 1 v145,v146,v147,v151 from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & rsmaster3.Fields("code").Value & " and vchtype=2 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " order by dated desc "
                                    Else
                                        ' In the union form only the tran2 half is limited to TOP
                                        ' 1. Every matching masterbundle row follows it, and their
                                        ' values are read under the first select's names v145 to
                                        ' v151. Because the loop below overwrites the rate on each
                                        ' row, the last row returned sets the rate.
                                        tempSql = "select * from (select top 1 v145,v146,v147,v151 from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & " and vchtype=2 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " order by dated desc ) as a "

                                        tempSql = tempSql & " union all "

                                        tempSql = tempSql & "select mainqty,altqty,subqty,GrdTag_GrdAmount from masterbundle where " & temp_NotVchTypes & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and griditemcode=" & rsmaster3.Fields("code").Value & " and vchtype=2 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                                        tempSql = tempSql & " and mccode=" & rsmaster1.Fields("code").Value & " "
                                    End If

                                    Dim rstemp As ADODB.Recordset = New ADODB.Recordset
                                    rstemp = QueryExecutor.RunSqlQueryReturn(tempSql, 1)
                                    If rstemp.RecordCount > 0 Then
                                        Do While rstemp.EOF = False
                                            ' A rate is the line amount divided by the line
                                            ' quantity. For example, v151 500 over v145 20 gives
                                            ' 25, so a closing main quantity of 30 is valued at
                                            ' 750. Only the main rate is used for the amount.
                                            If IsDBNull(rstemp.Fields("v145").Value) = False Then
                                                AvgIssueRate1 = rstemp.Fields("v151").Value / rstemp.Fields("v145").Value  'Stock Main
                                            End If
                                            If IsDBNull(rstemp.Fields("v146").Value) = False Then
                                                AvgIssueRate2 = rstemp.Fields("v151").Value / rstemp.Fields("v146").Value  'Stock Alt
                                            End If
                                            If IsDBNull(rstemp.Fields("v147").Value) = False Then
                                                AvgIssueRate3 = rstemp.Fields("v151").Value / rstemp.Fields("v147").Value  'Stock Sub
                                            End If
                                            rstemp.MoveNext()
                                        Loop
                                    End If
                                    ' When no main rate was found, the value falls back to opening
                                    ' value alone, and the ledger amount added earlier is dropped.
                                    If AvgIssueRate1 <> 0.0 Then
                                        Value_Amount = Value_MainQty * AvgIssueRate1
                                    Else
                                        Value_Amount = OpeningValue
                                    End If

                                ElseIf stkvalchoice = 5 Then 'User defined rate 
                                    ' The item's v31 times the closing main quantity. If no master
                                    ' row comes back, the amount stays as ledger plus opening
                                    ' value.
                                    tempSql = "select v31 from master1 where code=" & rsmaster3.Fields("code").Value & " "
                                    Dim rstemp As ADODB.Recordset = New ADODB.Recordset
                                    rstemp = QueryExecutor.RunSqlQueryReturn(tempSql, 1)
                                    If rstemp.RecordCount > 0 Then
                                        Do While rstemp.EOF = False
                                            Value_Amount = rstemp.Fields("v31").Value * Value_MainQty
                                            rstemp.MoveNext()
                                        Loop
                                    End If

                                ElseIf stkvalchoice = 2 Then 'Last purchase Rate

                                    If ReportFilters(13) = "N" Then
                                        tempSql = "select top 1 v145,v146,v147,v151 from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & " and vchtype=9 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & "  "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " order by dated desc "
                                    Else
                                        tempSql = "select * from (select top 1 v145,v146,v147,v151 from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & " and vchtype=9  "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & "  "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " order by dated desc ) as a "

                                        tempSql = tempSql & " union all "

                                        tempSql = tempSql & "select mainqty,altqty,subqty,GrdTag_GrdAmount from masterbundle where " & temp_NotVchTypes & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2))  and griditemcode=" & rsmaster3.Fields("code").Value & " and vchtype=9 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & "  "
                                        tempSql = tempSql & " and mccode=" & rsmaster1.Fields("code").Value & " "
                                    End If
                                    Dim rstemp As ADODB.Recordset = New ADODB.Recordset
                                    rstemp = QueryExecutor.RunSqlQueryReturn(tempSql, 1)
                                    If rstemp.RecordCount > 0 Then
                                        Do While rstemp.EOF = False
                                            If IsDBNull(rstemp.Fields("v145").Value) = False Then
                                                ' The line quantity is negated before dividing. For
                                                ' example, v151 1200 with v145 -40 gives 1200 / 40 =
                                                ' 30, and a closing main quantity of 10 is then
                                                ' valued at 300.
                                                AvgIssueRate1 = rstemp.Fields("v151").Value / (rstemp.Fields("v145").Value * (-1))  'Stock Main
                                            End If
                                            If IsDBNull(rstemp.Fields("v146").Value) = False Then
                                                AvgIssueRate2 = rstemp.Fields("v151").Value / (rstemp.Fields("v146").Value * (-1))  'Stock Alt
                                            End If
                                            If IsDBNull(rstemp.Fields("v147").Value) = False Then
                                                AvgIssueRate3 = rstemp.Fields("v151").Value / (rstemp.Fields("v147").Value * (-1))  'Stock Sub
                                            End If
                                            rstemp.MoveNext()
                                        Loop
                                    End If
                                    ' Same fallback as the branch for choice 1: without a main
                                    ' rate, only the opening value is kept.
                                    If AvgIssueRate1 <> 0.0 Then
                                        Value_Amount = Value_MainQty * AvgIssueRate1
                                    Else
                                        Value_Amount = OpeningValue
                                    End If

                                ElseIf stkvalchoice = 0 Then ' FIFO
                                    If ReportFilters(13) = "N" Then
                                        ' The opening entry is given vchcode 0 and the rows are
                                        ' sorted by vchcode descending. That puts higher voucher
                                        ' codes first and the opening entry last. The union takes
                                        ' its column names v1 and v4 from this first select.
                                        tempSql = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & rsmaster3.Fields("code").Value & ""
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "   union all"

                                        tempSql = tempSql & " select  v145,v151,vchcode from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & " and vchtype=2 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & ""
                                        tempSql = tempSql & "  and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "   ) as v order by vchcode desc"
                                    Else
                                        tempSql = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & rsmaster3.Fields("code").Value & ""
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "   union all"

                                        tempSql = tempSql & " select  v145,v151,vchcode from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & " and vchtype=2 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & ""
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "   union all "
                                        tempSql = tempSql & " select  mainqty,GrdTag_GrdAmount,vchcode from masterbundle where " & temp_NotVchTypes & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and griditemcode=" & rsmaster3.Fields("code").Value & " and vchtype=2 "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & ""
                                        tempSql = tempSql & "  and mccode=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "   ) as v order by vchcode desc"
                                    End If
                                    Dim rstemp As ADODB.Recordset = New ADODB.Recordset
                                    rstemp = QueryExecutor.RunSqlQueryReturn(tempSql, 1)
                                    Dim tAmount As Double = 0
                                    ' Layers are taken off the closing main quantity one by one. A
                                    ' layer is used whole while something still remains after it.
                                    ' The layer that would use up the rest is priced pro rata, and
                                    ' the remainder is then zero. Example: a closing quantity of
                                    ' 30 with layers 20 for 400, 25 for 750, and opening 10 for
                                    ' 100 gives 400 + 750/25*10 = 700. The opening layer then adds
                                    ' 0. With no rows the amount is 0.
                                    Dim remainingQty As Double = Value_MainQty
                                    If rstemp.RecordCount > 0 Then
                                        Do While rstemp.EOF = False
                                            If remainingQty - rstemp.Fields("v1").Value > 0 Then
                                                remainingQty = remainingQty - rstemp.Fields("v1").Value
                                                tAmount = tAmount + rstemp.Fields("v4").Value
                                            Else
                                                tAmount = tAmount + ((rstemp.Fields("v4").Value / rstemp.Fields("v1").Value) * remainingQty)
                                                remainingQty = 0
                                            End If
                                            rstemp.MoveNext()
                                        Loop
                                    End If
                                    Value_Amount = tAmount

                                ElseIf stkvalchoice = 3 Then ' LIFO
                                    If ReportFilters(13) = "N" Then
                                        ' The opening entry gets zero for vchcode, vchtype, dated
                                        ' and SrNo. Every voucher type is included, in ascending
                                        ' order of date, voucher type and voucher code.
                                        tempSql = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated,0 as SrNo from masteropnitem where mastercode1=" & rsmaster3.Fields("code").Value & " "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " union all "

                                        tempSql = tempSql & "  select  v145,v151,vchcode,vchtype,dated,SrNo from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & "  "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "  order by dated,vchtype,vchcode  "
                                    Else
                                        tempSql = "select v1,v4,0 as vchcode,0 as vchtype,0 as dated,0 as SrNo from masteropnitem where mastercode1=" & rsmaster3.Fields("code").Value & " "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " union all "

                                        tempSql = tempSql & "  select  v145,v151,vchcode,vchtype,dated,SrNo from tran2 where " & temp_NotVchTypes & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & rsmaster3.Fields("code").Value & "  "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                                        tempSql = tempSql & " and mastercode2=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & " union all "

                                        tempSql = tempSql & "  select  mainqty,GrdTag_GrdAmount,vchcode,vchtype,dated,SrNo from masterbundle where " & temp_NotVchTypes & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and griditemcode=" & rsmaster3.Fields("code").Value & "  "
                                        tempSql = tempSql & " and dated <  " & SQ(CDate(ReportFilters(6)), 0, False) & " "
                                        tempSql = tempSql & " and mccode=" & rsmaster1.Fields("code").Value & " "
                                        tempSql = tempSql & "  order by dated,vchtype,vchcode  "
                                    End If
                                    Dim rstemp As ADODB.Recordset = New ADODB.Recordset
                                    rstemp = QueryExecutor.RunSqlQueryReturn(tempSql, 1)
                                    Dim tstockqty As Double = 0
                                    Dim tstockamount As Double = 0
                                    Dim toamt As Double = 0
                                    If rstemp.RecordCount > 0 Then
                                        ' Keeps a running quantity and amount. Rows with vchtype
                                        ' 9, 10 or 11, plus 5 for negative quantities, rescale the
                                        ' amount to the new quantity at the current average. For
                                        ' example, quantity 40 with amount 800 and a row of -10
                                        ' gives 800/40*30 = 600. Other rows add their quantity and
                                        ' amount unless SrNo is above 1000, in which case they are
                                        ' skipped.
                                        Do While rstemp.EOF = False
                                            If rstemp.Fields("v1").Value < 0 Then
                                                If rstemp.Fields("vchtype").Value = 9 Or rstemp.Fields("vchtype").Value = 10 Or rstemp.Fields("vchtype").Value = 11 Or rstemp.Fields("vchtype").Value = 5 Then
                                                    toamt = tstockqty + rstemp.Fields("v1").Value
                                                    ' The zero check prevents division by zero. When the
                                                    ' running quantity is 0, the amount is left as it is
                                                    ' and only the quantity moves.
                                                    If tstockqty <> 0 Then tstockamount = tstockamount / tstockqty * toamt
                                                    tstockqty = tstockqty + rstemp.Fields("v1").Value
                                                    Value_Amount = tstockamount
                                                Else
                                                    If rstemp.Fields("SrNo").Value > 1000 Then
                                                        tstockqty = tstockqty + 0
                                                        tstockamount = tstockamount + 0
                                                    Else
                                                        tstockqty = tstockqty + rstemp.Fields("v1").Value
                                                        tstockamount = tstockamount + rstemp.Fields("v4").Value
                                                    End If
                                                    Value_Amount = tstockamount
                                                End If
                                            Else
                                                ' For incoming rows, only vchtype 9, 10 and 11
                                                ' rescale, and 5 is not among them. For example,
                                                ' quantity 30 with amount 600 and a row of +10 gives
                                                ' 600/30*40 = 800.
                                                If rstemp.Fields("vchtype").Value = 9 Or rstemp.Fields("vchtype").Value = 10 Or rstemp.Fields("vchtype").Value = 11 Then
                                                    toamt = tstockqty + rstemp.Fields("v1").Value
                                                    If tstockqty <> 0 Then tstockamount = tstockamount / tstockqty * toamt
                                                    tstockqty = tstockqty + rstemp.Fields("v1").Value
                                                    Value_Amount = tstockamount
                                                Else
                                                    If rstemp.Fields("SrNo").Value > 1000 Then
                                                        tstockqty = tstockqty + 0
                                                        tstockamount = tstockamount + 0
                                                    Else
                                                        tstockqty = tstockqty + rstemp.Fields("v1").Value
                                                        tstockamount = tstockamount + rstemp.Fields("v4").Value
                                                    End If
                                                    ' The amount is updated on every row, so after the
                                                    ' loop it holds the running amount after the last
                                                    ' row. With no rows, it keeps the ledger plus
                                                    ' opening value.
                                                    Value_Amount = tstockamount
                                                End If
                                            End If
                                            rstemp.MoveNext()
                                        Loop
                                    End If
                                End If

                            End If

                            ' Each item's figures pass through Fmt with two places before they are
                            ' added to the MC totals.
                            Total_MainQty = Total_MainQty + Fmt(Value_MainQty, 2)
                            Total_AltQty = Total_AltQty + Fmt(Value_AltQty, 2)
                            Total_SubQty = Total_SubQty + Fmt(Value_SubQty, 2)
                            Total_Amount = Total_Amount + Fmt(Value_Amount, 2)
                            rsmaster3.MoveNext()
                        Loop
                        Lsvitm2 = New ListViewItem(Temp4)
                        rsmaster2.MoveNext()
                    Loop

                    ' k points at the first value column after Particular, and it moves on only
                    ' for enabled columns.
                    k = 1

                    ' An MC appears only when its main quantity total is non-zero, even when the
                    ' Main column is hidden. An MC with zero main quantity but a non-zero amount
                    ' is left out.
                    If Total_MainQty <> 0 Then
                        Temp4(0) = rsmaster1.Fields("Name").Value

                        If ReportFilters(9) = "Y" Then

                            ' Negative totals are shown and added to the footer as their absolute
                            ' value. For example, -12.5 is shown as 12.50 and adds 12.5 to the
                            ' footer entry.
                            If Total_MainQty > 0 Then
                                Temp4(k) = Fmt(Total_MainQty, 2)
                                ' A blank footer entry is set to 0 first, so the CDbl conversion
                                ' works on the first row that reaches this column.
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + Total_MainQty, 2)
                            Else
                                Temp4(k) = Fmt(Total_MainQty * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + (Total_MainQty * (-1)), 2)
                            End If
                            k = k + 1
                        End If

                        If ReportFilters(10) = "Y" Then

                            If Total_AltQty > 0 Then
                                Temp4(k) = Fmt(Total_AltQty, 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + Total_AltQty, 2)
                            Else
                                Temp4(k) = Fmt(Total_AltQty * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + (Total_AltQty * (-1)), 2)
                            End If
                            k = k + 1
                        End If

                        If ReportFilters(11) = "Y" Then
                            If Total_SubQty > 0 Then
                                Temp4(k) = Fmt(Total_SubQty, 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + Total_SubQty, 2)
                            Else
                                Temp4(k) = Fmt(Total_SubQty * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + (Total_SubQty * (-1)), 2)
                            End If
                            k = k + 1
                        End If

                        If ReportFilters(12) = "Y" Then
                            If Total_Amount > 0 Then
                                Temp4(k) = Fmt(Total_Amount, 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + Total_Amount, 2)
                            Else
                                Temp4(k) = Fmt(Total_Amount * (-1), 2)
                                If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = Fmt(CDbl(Throw_Total_Footer(k)) + (Total_Amount * (-1)), 2)
                            End If
                            k = k + 1
                        End If

                        Lsvitm2 = New ListViewItem(Temp4)

                        ' With bins enabled, only an MC whose B6 is -1 gets a bin drill-down Tag.
                        ' Other MCs are listed without a Tag.
                        If udtinvclass.EnableBin = True Then
                            If rsmaster1.Fields("B6").Value = -1 Then
                                Lsvitm2.Tag = "BinWiseItemWiseOpen;" & ReportFilters(6) & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & "Under MC" & ";" & rsmaster1.Fields("Name").Value & ";" & "" & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";"
                            End If
                        Else
                            ' When several detail settings are on, each later assignment
                            ' overwrites the earlier one. The precedence is MRP, then batch, then
                            ' parameter, then serial number. The four Y/N fields after index 13
                            ' show which detail was chosen.
                            If ReportFilters(0) = "ONE" Then

                                If udtinvclass.SerialNoWiseDetails Then
                                    Lsvitm2.Tag = "StockLedgerItemWiseOpen;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rsmaster1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                End If
                                If udtinvclass.ParameterDetails Then
                                    Lsvitm2.Tag = "StockLedgerItemWiseOpen;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rsmaster1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                End If
                                If udtinvclass.EnableBatch Then
                                    Lsvitm2.Tag = "StockLedgerItemWiseOpen;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rsmaster1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "N" & ";" & "Y" & ";"
                                End If
                                If udtinvclass.MRPWiseDetails Then
                                    Lsvitm2.Tag = "StockLedgerItemWiseOpen;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rsmaster1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "Y" & ";"
                                End If
                                ' With none of the four detail settings on, all four detail fields
                                ' are "N".
                                If (udtinvclass.SerialNoWiseDetails = False And udtinvclass.ParameterDetails = False And udtinvclass.EnableBatch = False And udtinvclass.MRPWiseDetails = False) Then
                                    Lsvitm2.Tag = "StockLedgerItemWiseOpen;" & ReportFilters(2) & ";" & "ONE" & ";" & "" & ";" & rsmaster1.Fields("Name").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";"
                                End If
                            Else
                                ' For any item filter other than ONE, the Tag carries the item and
                                ' MC filters, the date, and the column switches. That lets the
                                ' alphabetical balances drill-down repeat the same selection.
                                Lsvitm2.Tag = "OpeningStockAlphabeticalBalancesOnly;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "Y" & ";" & ReportFilters(13) & ";"
                            End If
                        End If
                        ' Only rows that passed the non-zero main quantity check are added. An MC
                        ' with no qualifying items leaves no row.
                        MastList.Items.Add(Lsvitm2)

                    End If
                    rsmaster1.MoveNext()
                Loop
            End If

        End If
        ' This tail runs after a finished build and after the abort branch alike. It leaves both
        ' flags True and the progress bar hidden, and DoEvents lets pending UI messages such as
        ' repaints be processed before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
