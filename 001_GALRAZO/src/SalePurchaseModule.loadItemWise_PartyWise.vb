' Builds a sale and sale-return analysis into a details-view ListView from ADODB recordsets over
' the tran2 voucher lines. ReportFilters(13) picks one of two layouts: item blocks with one row
' per party, or one summarized row per item. For either layout the method resets the list and
' labels, then adds columns that match the chosen figures and sets the header labels. It then
' builds SQL whose filter clauses follow the item, party and MC modes, and walks the results
' writing rows. Each numeric cell also adds into Throw_Total_Footer at the same index as its
' column, and AppGlobals.reportAbort is read inside the loops and set at the end.
Imports ADODB
Partial Public Class SalePurchaseModule


    ''' <summary>
    ''' ReportFilters is read by position. Slots 0 to 2 hold the item mode, group and name; 3 to 5
    ''' the party mode, group and name; 6 to 8 the MC mode, group and name; 9 and 10 the date range.
    ''' Slots 11, 15 and 16 are Y flags for amounts, GST and voucher counts, 12 is the unit choice,
    ''' 13 the layout and 14 the sale type. ReportReload is set True on each build, so a later call
    ''' with RefreshReport checked takes the early stop path instead of rebuilding.
    ''' </summary>
    Sub loadItemWise_PartyWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                               ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                               ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                               ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                               ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                               ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When AppGlobals.Comp_CompanyDateType equals this constant, the header dates go through
        ' Format_BS_Date; any other date type prints them as dd-MM-yyyy through CDate and Format.
        Const ToBS As String = CompanyDateTypeAD
        ' Row counter for the progress bar. It starts at 1 and is read before it is incremented,
        ' so the first pass over four items shows 25 and the fourth shows 100.
        Dim tmpcntr As Long

        ' Column cursor. Each cell goes into ttmp at index mm and mm then advances, so the cells
        ' must be written in the same order the columns were added. Throw_Total_Footer is indexed
        ' by the same cursor, which keeps footer totals under their columns.
        Dim mm As Integer
        ' Row buffer of cell texts. It is reused for every header and detail row and cleared
        ' before each one.
        Dim ttmp() As String
        Dim mlisrno As ListViewItem
        ' Despite its name, this holds the SQL text of the per-item detail query, not an item
        ' name.
        Dim iname As String
        Dim rsTemp As Recordset
        Dim rsTemp1 As Recordset
        Dim rsTemp2 As Recordset
        ' With RefreshReport checked, a call made after a build has set ReportReload acts as a
        ' stop request. It raises tmpentercnt and reportAbort, hides the progress bar and returns
        ' without touching the list, its columns or the labels.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets pending window messages run so the hidden progress bar is repainted
            ' before the method returns.
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks that a build has started. Together with a checked RefreshReport, this makes
            ' the next call take the stop path above.
            ReportReload = True
            LableHading.Text = "Item Wise - Party Wise Sale Analysis"
            ' Items and columns are both cleared because each layout and option set adds its own
            ' columns. Old columns left in place would shift every index that ttmp and
            ' Throw_Total_Footer rely on.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Item-wise layout: a blue header row per item, followed by one row per party, unit
            ' set and voucher type for that item.
            If ReportFilters(13) = "ItemWise" Then
                ' The column count follows the options. The widest choice, Sales And Sales Return
                ' with a unit, amounts, GST and counts, gives 1 + 1 + 3 + 4 + 1 + 2 = 12 columns,
                ' which fits in the 16 buffer slots cleared per row.
                MastList.Columns.Add("Party Name", 220, HorizontalAlignment.Left)
                ' When ReportFilters(12) matches none of the three unit names, no unit column is
                ' added. The row writers then skip the unit cell too, so later cells stay aligned.
                If ReportFilters(12) = "Main" Then
                    MastList.Columns.Add("Main Unit", 140, HorizontalAlignment.Left)
                ElseIf ReportFilters(12) = "Alternate" Then
                    MastList.Columns.Add("Alt Unit", 140, HorizontalAlignment.Left)
                ElseIf ReportFilters(12) = "Sub" Then
                    MastList.Columns.Add("Sub Unit", 140, HorizontalAlignment.Left)
                End If
                ' Each sale type adds its quantity column first. The amount and average price pair
                ' follows only when ReportFilters(11) is Y, then the GST and voucher count columns
                ' on their own flags. The row writers below follow exactly this order.
                If ReportFilters(14) = "Sales Only" Then
                    MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters(14) = "Sales Return Only" Then
                    MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters(14) = "Net Sale" Then
                    MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                    ' The combined type shows sale, return and net side by side: three quantity
                    ' columns, then four amount columns when amounts are on, and two count columns
                    ' when counts are on.
                    MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch(sale)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("No. of vch(sale Return)", 100, HorizontalAlignment.Right)
                    End If
                End If
                ' In this layout Lbl_Header2 describes the party filter, Lbl_Header3 the MC filter
                ' and Lbl_Header4 the item filter; the summarized layout assigns these labels
                ' differently. A mode that matches no case leaves its label as ClearReportLabels
                ' left it.
                If ReportFilters(3) = "ONE" Then
                    Lbl_Header2.Text = "Party Name : " & ReportFilters(5)
                ElseIf ReportFilters(3) = "ALL" Then
                    Lbl_Header2.Text = "Party Name : All "
                ElseIf ReportFilters(3) = "GROUP" Then
                    Lbl_Header2.Text = "Party Group- " & ReportFilters(4)
                ElseIf ReportFilters(3) = "SELECTED" Then
                    Lbl_Header2.Text = "Party Name : Selected "
                End If
                If ReportFilters(6) = "ONE" Then
                    Lbl_Header3.Text = "MC : " & ReportFilters(8)
                ElseIf ReportFilters(6) = "ALL" Then
                    Lbl_Header3.Text = "MC : All "
                ElseIf ReportFilters(6) = "GROUP" Then
                    Lbl_Header3.Text = "MC Group- " & ReportFilters(7)
                ElseIf ReportFilters(6) = "SELECTED" Then
                    Lbl_Header3.Text = "MC Name : Selected "
                End If
                ' The CATEGORY item mode shows the category name from ReportFilters(2), the same
                ' slot that holds the item name in ONE mode.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header4.Text = "Item Name : All "
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header4.Text = "Item Group- " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header4.Text = "Item Name : Selected "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
                End If

                ' Both dates come from ReportFilters(9) and (10) as text. The non-matching branch
                ' converts them with CDate, so they must parse as dates in the current culture.
                If AppGlobals.Comp_CompanyDateType = ToBS Then
                    Lbl_Header5.Text = "From : " & Format_BS_Date(ReportFilters(9)) & " To : " & Format_BS_Date(ReportFilters(10))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
                End If

                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' CalculateReportLength receives the list only after all columns exist. The same
                ' report key is used by both layouts.
                CalculateReportLength("SalesItemWisePartyWise", MastList)

                ' ReDim gives 21 slots, 0 to 20. Each row clears only 0 to 15, which covers the at
                ' most 12 cells this layout writes.
                ReDim ttmp(0 To 20)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' These working values are declared once for the item-wise block and reset to zero
                ' for every detail row, so nothing carries from one party row to the next.
                Dim iname1 As String = ""
                Dim munit As String = ""
                Dim aunit As String = ""
                Dim sunit As String = ""
                Dim sum_saleqty As Double = 0
                Dim sum_salereturnqty As Double = 0
                Dim sum_netqty As Double = 0
                Dim sum_salereturnsqty As Double = 0
                Dim sum_salesqty As Double = 0
                Dim sum_saleaqty As Double = 0
                Dim sum_saleamt As Double = 0
                Dim sum_salereturnamt As Double = 0
                Dim sum_netsaleamt As Double = 0
                Dim sum_avgnetprice As Double = 0
                Dim sum_gst As Double = 0
                Dim sum_nettsalegst As Double = 0
                Dim sum_sale1 As Double = 0
                Dim sum_salereturnvch As Double = 0
                Dim sum_netvch As Double = 0
                Dim temp1 As String
                ' The outer query returns one row per item (mastercode1) that has a sale or
                ' sale-return line. Each item gets a blue header row and its own detail query.
                ' In this method vchtype 9 is used for sales and vchtype 3 for sale returns.
                temp1 = " select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as iname from tran2 where trantype=1 and vchtype in (9,3)"
                ' The item filter is applied to this header query and again to the detail query,
                ' so both agree on which items qualify. For ONE, single quotes in the name are
                ' doubled before it goes into the SQL literal, so Bolt 'A' becomes 'Bolt ''A''',
                ' and the match is made on either name or alias.
                If ReportFilters(0) = "ONE" Then
                    temp1 = temp1 & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' The result of FindMasterGroupOfBelow is placed directly before -1 inside the
                    ' IN list, so it is used as comma-terminated codes. A result of 12,15, yields
                    ' parentgrp in (12,15,-1), and an empty result still yields the valid list
                    ' (-1).
                    temp1 = temp1 & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & FindMasterGroupOfBelow(ReportFilters(1)) & "-1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    temp1 = temp1 & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedItem is spliced into the SQL as raw text, so it must already
                    ' hold a comma-separated list of item codes.
                    temp1 = temp1 & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' The category name is turned into a code by MasterData.MasterName2Code, and
                    ' items are then matched through mastercategory rows that carry that code.
                    temp1 = temp1 & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If
                ' The header query applies the MC filter but has no date or party condition. An
                ' item can therefore get a header row with nothing under it when none of its lines
                ' fall in the range or match the party filter.
                If ReportFilters(6) = "ONE" Then
                    temp1 = temp1 & " and mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
                ElseIf ReportFilters(6) = "GROUP" Then
                    temp1 = temp1 & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & FindMCGroupOfBelow(ReportFilters(7)) & "-1))   "
                ElseIf ReportFilters(6) = "SELECTED" Then
                    temp1 = temp1 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ")   "
                End If
                ' Grouping by mastercode1 alone gives one header row per item. The iname subquery
                ' depends only on mastercode1, so it is constant within each group.
                temp1 = temp1 & "  group by mastercode1"
                rsTemp = New Recordset
                rsTemp = GetRecordSet1.RunSqlQueryReturn(temp1, 1)
                tmpcntr = 1
                While Not rsTemp.EOF
                    ' The abort flag is checked once per item. An abort keeps the rows already
                    ' added and returns before the closing steps, so the progress bar is not
                    ' hidden by this path.
                    If AppGlobals.reportAbort = True Then Exit Sub
                    ' The progress value is the share of header rows reached, taken from
                    ' RecordCount of the header recordset, so three of four items gives (3 / 4) *
                    ' 100 = 75.
                    PrgressBar.Value = (tmpcntr / rsTemp.RecordCount) * 100
                    tmpcntr = tmpcntr + 1
                    ' Clearing the buffer leaves the header row with only the item name in its
                    ' first cell and blanks elsewhere.
                    ttmp(0) = ""
                    ttmp(1) = ""
                    ttmp(2) = ""
                    ttmp(3) = ""
                    ttmp(4) = ""
                    ttmp(5) = ""
                    ttmp(6) = ""
                    ttmp(7) = ""
                    ttmp(8) = ""
                    ttmp(9) = ""
                    ttmp(10) = ""
                    ttmp(11) = ""
                    ttmp(12) = ""
                    ttmp(13) = ""
                    ttmp(14) = ""
                    ttmp(15) = ""
                    mm = 0
                    ' A null item name still produces a header row, just a blank one. An item
                    ' named Bolt shows as ********  Bolt  ********.
                    If Not IsDBNull(rsTemp.Fields("iname").Value) Then
                        ttmp(mm) = "********  " & rsTemp.Fields("iname").Value & "  ********  "
                    End If
                    mm = mm + 1
                    mlisrno = New ListViewItem(ttmp)
                    ' Blue text marks the item header rows. They carry no Tag, unlike the party
                    ' rows added below them.
                    mlisrno.ForeColor = Color.Blue
                    MastList.Items.Add(mlisrno)
                    ' The detail query returns one row per party (v80), unit codes and voucher
                    ' type for the current item in the date range, over the MCs the filter takes.
                    ' Each row carries the summed v145 quantity, the v151 amount, the
                    ' v138+v139+v140 GST and a count of voucher lines.
                    iname = "    select (select name from master1 as m where m.code=tran2.mastercode1) as item,v80,mastercode1,vchtype,"
                    ' Each name lookup is a scalar subquery on master1 keyed by code. v80 supplies
                    ' the party name, and v4, v7 and v10 supply the three unit names.
                    iname = iname & " (select name from master1 as m where m.code=tran2.v80) as party,max(tran2.mastercode2) as mastercode2,"
                    iname = iname & "  sum(v145)  as qty,"
                    iname = iname & "  sum(v151) as amt,"
                    ' count(vchcode) counts voucher lines, not distinct vouchers, so one voucher
                    ' with two lines for the same party and item counts as 2. The GST is the sum
                    ' of v138, v139 and v140 per line.
                    iname = iname & "   count(vchcode) as vch1,   sum(v138 + v139 + v140) as gst1,"
                    iname = iname & " (select name from master1 as m where m.code=tran2.v4) as munit,"
                    iname = iname & "  (select name from master1 as m where m.code=tran2.v7) as aunit,"
                    iname = iname & "  (select name from master1 as m where m.code=tran2.v10) as sunit"
                    iname = iname & "   from tran2 where trantype=1 "
                    ' The voucher types in the detail query follow the sale type: 9 only, 3 only,
                    ' or both for the two combined types. Any other ReportFilters(14) value adds
                    ' no type condition here and also matches no row writer below, so no party
                    ' rows appear.
                    If ReportFilters(14) = "Sales Only" Then
                        iname = iname & "   and vchtype in (9)"
                    ElseIf ReportFilters(14) = "Sales Return Only" Then
                        iname = iname & "   and vchtype in (3)"
                    ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                        iname = iname & "   and vchtype in (9,3)"
                    ElseIf ReportFilters(14) = "Net Sale" Then
                        iname = iname & "   and vchtype in (9,3)"
                    End If
                    ' This binds the detail query to the current header item. The code is
                    ' concatenated without quotes, so it is used as a number.
                    iname = iname & " and mastercode1 = " & rsTemp.Fields("mastercode1").Value & ""
                    ' The date range is applied only in this detail query. Both ends are inclusive
                    ' and both pass through FormatDateString.
                    iname = iname & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False) & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                    ' With mastercode1 already fixed to one item, this repeated item clause
                    ' narrows nothing further, but it keeps the detail query in step with the
                    ' header query.
                    If ReportFilters(0) = "ONE" Then
                        iname = iname & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        iname = iname & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & FindMasterGroupOfBelow(ReportFilters(1)) & "-1)) "
                    ElseIf ReportFilters(0) = "ALL" Then
                        iname = iname & ""
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        iname = iname & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        iname = iname & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                    End If
                    ' Parties are matched on v80, the same column this query groups by and names
                    ' as the party. ALL adds no clause. The GROUP list from FindAcGroupOfBelow,
                    ' called with False, is closed with -1 like the other group lists.
                    If ReportFilters(3) = "ONE" Then
                        iname = iname & " and v80 in  (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "'))  "
                    ElseIf ReportFilters(3) = "GROUP" Then
                        iname = iname & " and v80 in (select code from master1 where mastertype=2 and parentgrp in (" & FindAcGroupOfBelow(ReportFilters(4), False) & "-1))"
                    ElseIf ReportFilters(3) = "SELECTED" Then
                        iname = iname & " and v80 in (" & AppGlobals.TempSelectedAccount & ")"
                    End If
                    ' The MC filter repeats the header query's clause. With no ALL case here, any
                    ' mode other than ONE, GROUP or SELECTED leaves MCs unfiltered.
                    If ReportFilters(6) = "ONE" Then
                        iname = iname & " and mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
                    ElseIf ReportFilters(6) = "GROUP" Then
                        iname = iname & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & FindMCGroupOfBelow(ReportFilters(7)) & "-1))   "
                    ElseIf ReportFilters(6) = "SELECTED" Then
                        iname = iname & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ")   "
                    End If

                    ' Grouping by v4, v7, v10 and vchtype as well as party means one party can
                    ' yield several rows. A sale and a return for the same party come back as two
                    ' rows, and lines in different unit sets also split.
                    iname = iname & "  group by mastercode1,v80,v4,v7,v10,vchtype"

                    rsTemp2 = New Recordset
                    rsTemp2 = GetRecordSet1.RunSqlQueryReturn(iname, 1)
                    tmpcntr = 1
                    While Not rsTemp2.EOF
                        ttmp(0) = ""
                        ttmp(1) = ""
                        ttmp(2) = ""
                        ttmp(3) = ""
                        ttmp(4) = ""
                        ttmp(5) = ""
                        ttmp(6) = ""
                        ttmp(7) = ""
                        ttmp(8) = ""
                        ttmp(9) = ""
                        ttmp(10) = ""
                        ttmp(11) = ""
                        ttmp(12) = ""
                        ttmp(13) = ""
                        ttmp(14) = ""
                        ttmp(15) = ""
                        ' Everything a row shows is reset here, so a return row never reuses the
                        ' sale values of the previous row.
                        iname1 = ""
                        munit = ""
                        aunit = ""
                        sunit = ""
                        sum_salereturnqty = 0
                        sum_saleqty = 0
                        sum_netqty = 0
                        sum_salereturnsqty = 0
                        sum_salesqty = 0
                        sum_saleaqty = 0
                        sum_saleamt = 0
                        sum_salereturnamt = 0
                        sum_netsaleamt = 0
                        sum_avgnetprice = 0
                        sum_sale1 = 0
                        sum_salereturnvch = 0
                        sum_gst = 0
                        sum_nettsalegst = 0
                        sum_netvch = 0
                        mm = 0
                        ' Null names become empty cells rather than errors, because each field is
                        ' copied only when it is not DBNull.
                        If Not IsDBNull(rsTemp2.Fields("party").Value) Then
                            iname1 = rsTemp2.Fields("party").Value
                        End If
                        If Not IsDBNull(rsTemp2.Fields("munit").Value) Then
                            munit = rsTemp2.Fields("munit").Value
                        End If
                        If Not IsDBNull(rsTemp2.Fields("aunit").Value) Then
                            aunit = rsTemp2.Fields("aunit").Value
                        End If
                        If Not IsDBNull(rsTemp2.Fields("sunit").Value) Then
                            sunit = rsTemp2.Fields("sunit").Value
                        End If
                        ' Only one branch runs per row, since each row has one vchtype. A type 9
                        ' row fills the sale values and a type 3 row the return values, while the
                        ' other set stays zero from the reset. For type 9 the count goes into
                        ' sum_salereturnvch and the GST into sum_nettsalegst; for type 3 the count
                        ' goes into sum_sale1 and the GST into sum_gst.
                        If rsTemp2.Fields("vchtype").Value = 9 Then
                            If Not IsDBNull(rsTemp2.Fields("qty").Value) Then
                                ' The sale sum is negated, so a v145 total of -10 shows as 10.
                                ' Return sums are taken as they are.
                                sum_saleqty = rsTemp2.Fields("qty").Value * -1

                            End If
                            If Not IsDBNull(rsTemp2.Fields("amt").Value) Then
                                sum_saleamt = rsTemp2.Fields("amt").Value
                            End If
                            If Not IsDBNull(rsTemp2.Fields("gst1").Value) Then
                                sum_nettsalegst = rsTemp2.Fields("gst1").Value
                            End If

                            If Not IsDBNull(rsTemp2.Fields("vch1").Value) Then
                                sum_salereturnvch = rsTemp2.Fields("vch1").Value
                            End If
                        ElseIf rsTemp2.Fields("vchtype").Value = 3 Then
                            If Not IsDBNull(rsTemp2.Fields("qty").Value) Then
                                sum_salereturnqty = rsTemp2.Fields("qty").Value

                            End If
                            If Not IsDBNull(rsTemp2.Fields("amt").Value) Then
                                sum_salereturnamt = rsTemp2.Fields("amt").Value
                            End If
                            If Not IsDBNull(rsTemp2.Fields("gst1").Value) Then
                                sum_gst = rsTemp2.Fields("gst1").Value
                            End If
                            If Not IsDBNull(rsTemp2.Fields("vch1").Value) Then
                                sum_sale1 = rsTemp2.Fields("vch1").Value
                            End If
                        End If
                        ' Net values are worked per row. A sale row with quantity 10 and amount
                        ' 500 gives net 10 and 500; a return row for the same party with 4 and 200
                        ' gives net -4 and -200. sum_avgnetprice holds sale GST minus return GST,
                        ' not a price, and it fills the GST column for the net and combined types.
                        sum_netqty = sum_saleqty - sum_salereturnqty
                        sum_netsaleamt = sum_saleamt - sum_salereturnamt
                        sum_avgnetprice = sum_nettsalegst - sum_gst


                        ' sum_netvch takes the row's own line count whatever its type. It fills
                        ' the count column only in Net Sale mode.
                        sum_netvch = rsTemp2.Fields("vch1").Value
                        ' Sales Only adds a row only when sale quantity and amount are both
                        ' non-zero. That skips return rows, whose sale values stay zero, and keeps
                        ' the average price division away from a zero quantity.
                        If ReportFilters(14) = "Sales Only" Then
                            If sum_saleqty <> 0 And sum_saleamt <> 0 Then
                                ttmp(mm) = iname1
                                mm = mm + 1
                                ' The unit cell shows the name looked up from v4, v7 or v10. In
                                ' this layout the quantity is always the v145 sum whichever unit
                                ' is chosen.
                                If ReportFilters(12) = "Main" Then
                                    ttmp(mm) = munit
                                    mm = mm + 1
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    ttmp(mm) = aunit
                                    mm = mm + 1
                                ElseIf ReportFilters(12) = "Sub" Then
                                    ttmp(mm) = sunit
                                    mm = mm + 1
                                End If
                                ttmp(mm) = fg(sum_saleqty, 2)
                                ' An empty footer slot is seeded with 0 before adding, so the
                                ' first row's value becomes the total. For example, an empty slot
                                ' plus 10 gives 10, and a later row of 5 gives 15. Because the
                                ' slot index equals the column index, totals land under their
                                ' columns.
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_saleqty, 2)
                                mm = mm + 1
                                If ReportFilters(11) = "Y" Then
                                    ttmp(mm) = fg(sum_saleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_saleamt, 2)
                                    mm = mm + 1
                                    ' The average price is amount over quantity, for example 500 /
                                    ' 10 = 50. It gets no footer total, so its Throw_Total_Footer
                                    ' slot is left untouched.
                                    ttmp(mm) = fg(sum_saleamt / sum_saleqty, 2)
                                    mm = mm + 1
                                End If
                                If ReportFilters(15) = "Y" Then
                                    ttmp(mm) = fg(sum_nettsalegst, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_nettsalegst, 2)
                                    mm = mm + 1
                                End If
                                If ReportFilters(16) = "Y" Then
                                    ' Voucher counts are written as raw numbers with no footer
                                    ' total. In this branch the count comes from
                                    ' sum_salereturnvch, which holds the type 9 count.
                                    ttmp(mm) = sum_salereturnvch
                                    mm = mm + 1
                                End If
                                mlisrno = New ListViewItem(ttmp)
                                ' The Tag carries drill-down data as semicolon-separated fields: a
                                ' handler key, party, item name, Y, the row's largest mastercode2,
                                ' the date range, sale type, GST flag, two Y values and the amount
                                ' flag. The fields are positional, so adding one shifts all later
                                ' ones, and a name containing a semicolon shifts them too.
                                mlisrno.Tag = "OnClickSalesAnalysis;" & iname1 & ";" & rsTemp.Fields("iname").Value & ";" & "Y" & ";" & rsTemp2.Fields("mastercode2").Value & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(11) & ";"
                                MastList.Items.Add(mlisrno)
                            End If
                        ElseIf ReportFilters(14) = "Sales Return Only" Then
                            ' Sales Return Only keeps rows whose return quantity and amount are
                            ' both non-zero, which excludes sale rows. The return quantity is
                            ' shown with its stored sign.
                            If sum_salereturnqty <> 0 And sum_salereturnamt <> 0 Then
                                ttmp(mm) = iname1
                                mm = mm + 1
                                If ReportFilters(12) = "Main" Then
                                    ttmp(mm) = munit
                                    mm = mm + 1
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    ttmp(mm) = aunit
                                    mm = mm + 1
                                ElseIf ReportFilters(12) = "Sub" Then
                                    ttmp(mm) = sunit
                                    mm = mm + 1
                                End If
                                ttmp(mm) = fg(sum_salereturnqty, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnqty, 2)
                                mm = mm + 1
                                If ReportFilters(11) = "Y" Then
                                    ttmp(mm) = fg(sum_salereturnamt, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnamt, 2)
                                    mm = mm + 1
                                    ' Return average price is return amount over return quantity,
                                    ' for example 200 / 4 = 50. It is guarded by the zero check
                                    ' above and has no footer total.
                                    ttmp(mm) = fg(sum_salereturnamt / sum_salereturnqty, 2)
                                    mm = mm + 1
                                End If
                                If ReportFilters(15) = "Y" Then
                                    ttmp(mm) = fg(sum_gst, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_gst, 2)
                                    mm = mm + 1
                                End If
                                If ReportFilters(16) = "Y" Then
                                    ' The count here comes from sum_sale1, which holds the type 3
                                    ' count for return rows.
                                    ttmp(mm) = sum_sale1
                                    mm = mm + 1
                                End If
                                mlisrno = New ListViewItem(ttmp)
                                mlisrno.Tag = "OnClickSalesAnalysis;" & iname1 & ";" & rsTemp.Fields("iname").Value & ";" & "Y" & ";" & rsTemp2.Fields("mastercode2").Value & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(11) & ";"
                                MastList.Items.Add(mlisrno)
                            End If
                        ElseIf ReportFilters(14) = "Net Sale" Then

                            ' Net Sale rows are added without a zero check, so every detail row
                            ' appears: a sale row shows positive net values and a return row
                            ' negative ones.
                            ttmp(mm) = iname1
                            mm = mm + 1
                            If ReportFilters(12) = "Main" Then
                                ttmp(mm) = munit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Alternate" Then
                                ttmp(mm) = aunit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Sub" Then
                                ttmp(mm) = sunit
                                mm = mm + 1
                            End If
                            ttmp(mm) = fg(sum_netqty, 2)
                            If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                            Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_netqty, 2)
                            mm = mm + 1
                            If ReportFilters(11) = "Y" Then
                                ttmp(mm) = fg(sum_netsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_netsaleamt, 2)
                                mm = mm + 1
                                ' Double division does not throw, so a zero net quantity gives
                                ' Infinity or NaN as the average price instead of an error.
                                ttmp(mm) = fg(sum_netsaleamt / sum_netqty, 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                ' The GST cell shows the per-row GST difference. A sale row shows
                                ' its sale GST and a return row shows the negative of its return
                                ' GST.
                                ttmp(mm) = fg(sum_avgnetprice, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_avgnetprice, 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(16) = "Y" Then
                                ttmp(mm) = sum_netvch
                                mm = mm + 1
                            End If
                            mlisrno = New ListViewItem(ttmp)
                            mlisrno.Tag = "OnClickSalesAnalysis;" & iname1 & ";" & rsTemp.Fields("iname").Value & ";" & "Y" & ";" & rsTemp2.Fields("mastercode2").Value & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(11) & ";"
                            MastList.Items.Add(mlisrno)
                        ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                            ' In the combined type a row is kept when its net quantity and amount
                            ' are non-zero. Sale and return arrive on separate rows, so each kept
                            ' row fills one pair and shows zeros in the other. A sale row of 10
                            ' and 500 shows quantities 10, 0, 10 and amounts 500, 0, 500.
                            If sum_netqty <> 0 And sum_netsaleamt <> 0 Then
                                ttmp(mm) = iname1
                                mm = mm + 1
                                If ReportFilters(12) = "Main" Then
                                    ttmp(mm) = munit
                                    mm = mm + 1
                                ElseIf ReportFilters(12) = "Alternate" Then
                                    ttmp(mm) = aunit
                                    mm = mm + 1
                                ElseIf ReportFilters(12) = "Sub" Then
                                    ttmp(mm) = sunit
                                    mm = mm + 1
                                End If
                                ' Each of the three quantities adds to its own footer slot. A
                                ' return row therefore lowers the net total: 10 from a sale row
                                ' plus -4 from a return row gives a net total of 6.
                                ttmp(mm) = fg(sum_saleqty, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_saleqty, 2)
                                mm = mm + 1
                                ttmp(mm) = fg(sum_salereturnqty, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnqty, 2)
                                mm = mm + 1
                                ttmp(mm) = fg(sum_netqty, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_netqty, 2)
                                mm = mm + 1
                                If ReportFilters(11) = "Y" Then
                                    ttmp(mm) = fg(sum_saleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_saleamt, 2)
                                    mm = mm + 1
                                    ttmp(mm) = fg(sum_salereturnamt, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnamt, 2)
                                    mm = mm + 1
                                    ttmp(mm) = fg(sum_netsaleamt, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_netsaleamt, 2)
                                    mm = mm + 1
                                    ' The average price uses the row's net figures, so a return
                                    ' row of -4 and -200 also shows 50.
                                    ttmp(mm) = fg(sum_netsaleamt / sum_netqty, 2)
                                    mm = mm + 1
                                End If
                                If ReportFilters(15) = "Y" Then
                                    ttmp(mm) = fg(sum_avgnetprice, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_avgnetprice, 2)
                                    mm = mm + 1
                                End If
                                If ReportFilters(16) = "Y" Then
                                    ' The two count cells follow the two count columns: the type 9
                                    ' count from sum_salereturnvch first, then the type 3 count
                                    ' from sum_sale1. Only one of them is non-zero on any row.
                                    ttmp(mm) = sum_salereturnvch
                                    mm = mm + 1
                                    ttmp(mm) = sum_sale1
                                    mm = mm + 1
                                End If
                                mlisrno = New ListViewItem(ttmp)
                                mlisrno.Tag = "OnClickSalesAnalysis;" & iname1 & ";" & rsTemp.Fields("iname").Value & ";" & "Y" & ";" & rsTemp2.Fields("mastercode2").Value & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & "Y" & ";" & "Y" & ";" & ReportFilters(11) & ";"
                                MastList.Items.Add(mlisrno)
                            End If
                        End If

                        ' Each header item runs its own detail recordset, so the number of queries
                        ' grows with the number of items.
                        rsTemp2.MoveNext()
                    End While
                    rsTemp.MoveNext()
                End While

            End If


            ' Summarized layout: one row per item and unit set, with totals from correlated
            ' subqueries. The item-wise block above also tests ReportFilters(13), so only the
            ' block that matches adds columns and rows.
            If ReportFilters(13) = "Summarized" Then
                ' The column sets mirror the item-wise layout except that the first column names
                ' the item instead of the party. The row writers below depend on the same column
                ' order.
                MastList.Columns.Add("Item Name", 140, HorizontalAlignment.Left)
                If ReportFilters(12) = "Main" Then
                    MastList.Columns.Add("Main Unit", 140, HorizontalAlignment.Left)
                ElseIf ReportFilters(12) = "Alternate" Then
                    MastList.Columns.Add("Alt Unit", 140, HorizontalAlignment.Left)
                ElseIf ReportFilters(12) = "Sub" Then
                    MastList.Columns.Add("Sub Unit", 140, HorizontalAlignment.Left)
                End If
                If ReportFilters(14) = "Sales Only" Then
                    MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters(14) = "Sales Return Only" Then
                    MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters(14) = "Net Sale" Then
                    MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                    MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(15) = "Y" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(16) = "Y" Then
                        MastList.Columns.Add("No. of vch(sale)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("No. of vch(sale Return)", 100, HorizontalAlignment.Right)
                    End If
                End If

                ' xx holds the party group list only in GROUP mode. It is built before the query
                ' text so the party clause can splice it in, and it stays empty for every other
                ' mode.
                Dim xx As String = ""
                If ReportFilters(3) = "GROUP" Then
                    xx = FindAcGroupOfBelow(ReportFilters(4), False)
                End If

                ' Here Lbl_Header2 describes items, Lbl_Header4 the account filter and Lbl_Header3
                ' the MC filter. Account mode also has a CATEGORY case here that the item-wise
                ' layout lacks.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Item : All Items "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Item : Selected "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
                End If
                If ReportFilters(3) = "ONE" Then
                    Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
                ElseIf ReportFilters(3) = "GROUP" Then
                    Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
                ElseIf ReportFilters(3) = "ALL" Then
                    Lbl_Header4.Text = "Account : All Accounts "
                ElseIf ReportFilters(3) = "SELECTED" Then
                    Lbl_Header4.Text = "Account : Selected "
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
                End If

                If ReportFilters(6) = "ONE" Then
                    Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
                ElseIf ReportFilters(6) = "GROUP" Then
                    Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
                ElseIf ReportFilters(6) = "ALL" Then
                    Lbl_Header3.Text = "MC : All MCs "
                ElseIf ReportFilters(6) = "SELECTED" Then
                    Lbl_Header3.Text = "MC : Selected "
                End If

                ' The date header follows the same rule as in the item-wise layout.
                If AppGlobals.Comp_CompanyDateType = ToBS Then
                    Lbl_Header5.Text = "From : " & Format_BS_Date(ReportFilters(9)) & " To : " & Format_BS_Date(ReportFilters(10))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy")
                End If

                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                CalculateReportLength("SalesItemWisePartyWise", MastList)

                ' The buffer is sized as before. At most 12 cells are written per row here, within
                ' the 16 slots cleared each time.
                ReDim ttmp(0 To 20)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' These locals belong to the summarized block and are reset for every item row
                ' before any field is read.
                Dim iname1 As String = ""
                Dim munit As String = ""
                Dim aunit As String = ""
                Dim sunit As String = ""
                Dim sum_netqty As Double = 0
                Dim sum_salereturnqty As Double = 0
                Dim sum_saleqty As Double = 0
                Dim sum_saleamt As Double = 0
                Dim sum_salereturnamt As Double = 0
                Dim sum_netsaleamt As Double = 0
                Dim sum_avgprice As Double = 0
                Dim sum_avgnetprice As Double = 0
                Dim sum_netavgprice As Double = 0
                Dim sum_gst As Double = 0
                Dim sum_nettsalegst As Double = 0
                Dim sum_netgst As Double = 0
                Dim sum_sale1 As Double = 0
                Dim sum_salereturnvch As Double = 0
                Dim sum_netvch As Double = 0
                Dim temp1 As String
                ' The outer select reads one set of totals per row of the derived table v. Each
                ' total is a correlated subquery over tran2 or GSTSummary keyed only by item,
                ' voucher type and the date range. The totals therefore cover the item's lines
                ' across all parties and MCs; the party and MC filters below decide only which
                ' items and unit names appear.
                temp1 = "    select itemname,salevchcount,saleqty,saleaqty,salesqty,saleamt,salereturnqty,salereturnaqty,salereturnsqty,salereturnamt,mastercode1,salegst,salereturngst,salereturnvchcount,unit,aunit,sunit from"
                temp1 = temp1 & " (select dated,vchtype,vchcode,vchno,srno,mastercode1,mastercode2,"
                temp1 = temp1 & "  (select name from master1 as m where m.code=tran2.mastercode1) as itemname,"
                temp1 = temp1 & "   (select name from master1 as m where m.code=tran2.v4) as unit,"
                temp1 = temp1 & "   (select name from master1 as m where m.code=tran2.v7) as aunit,"
                temp1 = temp1 & "  (select name from master1 as m where m.code=tran2.v10) as sunit,"
                ' Voucher counts count vchcode values on matching lines, so a voucher with two
                ' lines for the same item counts twice.
                temp1 = temp1 & "  (select count(vchcode) from tran2 as t where t.mastercode1=tran2.mastercode1 and vchtype=9"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salevchcount,"
                temp1 = temp1 & "   (select count(vchcode) from tran2 as t where t.mastercode1=tran2.mastercode1 and vchtype=3"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salereturnvchcount,"
                ' v145, v146 and v147 are summed separately so the unit choice can pick the
                ' matching quantity later: v145 for Main, v146 for Alternate and v147 for Sub.
                temp1 = temp1 & "  (select sum(v145) from tran2 as t where t.mastercode1=tran2.mastercode1 and t.vchtype=9"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as saleqty, "
                temp1 = temp1 & "  (select sum(v146) from tran2 as t where t.mastercode1=tran2.mastercode1 and t.vchtype=9"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as saleaqty, "
                temp1 = temp1 & "  (select sum(v147) from tran2 as t where t.mastercode1=tran2.mastercode1 and t.vchtype=9"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salesqty, "
                temp1 = temp1 & "   (select sum(v151)from tran2 as t where t.mastercode1=tran2.mastercode1 and vchtype=9"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as saleamt,"
                temp1 = temp1 & "   (select sum(v145) from tran2 as t where t.mastercode1=tran2.mastercode1 and t.vchtype=3"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salereturnqty, "
                temp1 = temp1 & "   (select sum(v146) from tran2 as t where t.mastercode1=tran2.mastercode1 and t.vchtype=3"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salereturnaqty, "
                temp1 = temp1 & "   (select sum(v147) from tran2 as t where t.mastercode1=tran2.mastercode1 and t.vchtype=3"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salereturnsqty, "
                temp1 = temp1 & "  (select sum(v151)from tran2 as t where t.mastercode1=tran2.mastercode1 and vchtype=3"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salereturnamt,"
                ' GST comes from GSTSummary rather than tran2. It adds igstamt, cgstamt and
                ' sgstamt for the item and voucher type over the same dates.
                temp1 = temp1 & "  (select sum(igstamt + cgstamt + sgstamt) from GSTSummary as g where g.itemcode=tran2.mastercode1  and g.vchtype=9"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salegst, "
                temp1 = temp1 & "  (select sum(igstamt + cgstamt + sgstamt) from GSTSummary as g where g.itemcode=tran2.mastercode1  and g.vchtype=3"
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "
                temp1 = temp1 & " ) as salereturngst"
                ' The inner rows are the item's lines in the date range under trantype 1. Voucher
                ' types 9 and 3 are applied only after grouping, in the outer where.
                temp1 = temp1 & "  from tran2 where trantype=1 "
                temp1 = temp1 & " and dated >= " & FormatDateString(CDate(ReportFilters(9)), 0, False)
                temp1 = temp1 & "  and dated <= " & FormatDateString(CDate(ReportFilters(10)), 0, False) & " "

                ' The item clauses match those of the item-wise layout, including the quote
                ' doubling and the comma-terminated group list closed with -1.
                If ReportFilters(0) = "ONE" Then
                    temp1 = temp1 & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
                ElseIf ReportFilters(0) = "GROUP" Then
                    temp1 = temp1 & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & FindMasterGroupOfBelow(ReportFilters(1)) & "-1)) "
                ElseIf ReportFilters(0) = "ALL" Then
                    temp1 = temp1 & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    temp1 = temp1 & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    temp1 = temp1 & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
                End If
                ' Parties are matched through tran1: a line qualifies when its vchcode belongs to
                ' a tran1 row whose v1 matches the party filter. Only the ONE case also limits
                ' those tran1 rows to types 9 and 3. GROUP splices xx, so an empty xx yields in (
                ' -1 ).
                If ReportFilters(3) = "ONE" Then
                    temp1 = temp1 & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "')) and vchtype in (9,3)  )  "
                ElseIf ReportFilters(3) = "GROUP" Then
                    temp1 = temp1 & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & xx & " -1 ) )) "
                ElseIf ReportFilters(3) = "SELECTED" Then
                    temp1 = temp1 & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    ' The account category is turned into a code by MasterData.MasterName2Code,
                    ' and accounts are matched through mastercategory rows with that code.
                    temp1 = temp1 & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
                End If
                If ReportFilters(6) = "ONE" Then
                    temp1 = temp1 & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
                ElseIf ReportFilters(6) = "GROUP" Then
                    temp1 = temp1 & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & FindMCGroupOfBelow(ReportFilters(7)) & "-1)) "
                ElseIf ReportFilters(6) = "ALL" Then
                    temp1 = temp1 & ""
                ElseIf ReportFilters(6) = "SELECTED" Then
                    temp1 = temp1 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                End If
                ' The derived table has one row per voucher line. The outer group by then
                ' collapses those rows into one row per combination of item and unit names, each
                ' with the item's totals.
                temp1 = temp1 & "    group by dated,vchtype,vchcode,vchno,srno,mastercode2,v4,mastercode1,v7,v10) as v  where vchtype in (9,3)"
                temp1 = temp1 & "    group by mastercode1,itemname,saleqty,saleaqty,salesqty,saleamt,salereturnqty,salereturnaqty,salereturnsqty,salereturnamt,salevchcount,salegst,salereturngst,salereturnvchcount,unit,aunit,sunit "
                ' Rows of one item stay together when unit names split it. Each such row repeats
                ' the item's full totals, so an item with lines in two unit sets gives two rows
                ' with the same quantities.
                temp1 = temp1 & "  order by mastercode1"

                rsTemp1 = New Recordset
                rsTemp1 = GetRecordSet1.RunSqlQueryReturn(temp1, 1)
                tmpcntr = 1
                While Not rsTemp1.EOF
                    ' The abort check and the progress value work as in the item-wise loop, here
                    ' over the rows of the summarized recordset.
                    If AppGlobals.reportAbort = True Then Exit Sub
                    PrgressBar.Value = (tmpcntr / rsTemp1.RecordCount) * 100
                    tmpcntr = tmpcntr + 1
                    ttmp(0) = ""
                    ttmp(1) = ""
                    ttmp(2) = ""
                    ttmp(3) = ""
                    ttmp(4) = ""
                    ttmp(5) = ""
                    ttmp(6) = ""
                    ttmp(7) = ""
                    ttmp(8) = ""
                    ttmp(9) = ""
                    ttmp(10) = ""
                    ttmp(11) = ""
                    ttmp(12) = ""
                    ttmp(13) = ""
                    ttmp(14) = ""
                    ttmp(15) = ""
                    ' The cursor and every working value are reset per item row, so the figures of
                    ' one item never leak into the next.
                    mm = 0
                    iname1 = ""
                    munit = ""
                    aunit = ""
                    sunit = ""
                    sum_salereturnqty = 0
                    sum_saleqty = 0
                    sum_netqty = 0
                    sum_saleamt = 0
                    sum_salereturnamt = 0
                    sum_netsaleamt = 0
                    sum_avgprice = 0
                    sum_avgnetprice = 0
                    sum_netavgprice = 0
                    sum_gst = 0
                    sum_nettsalegst = 0
                    sum_netgst = 0
                    sum_netvch = 0
                    sum_sale1 = 0
                    sum_salereturnvch = 0
                    ' Null item or unit names become empty cells rather than errors.
                    If Not IsDBNull(rsTemp1.Fields("itemname").Value) Then
                        iname1 = rsTemp1.Fields("itemname").Value
                    End If
                    If Not IsDBNull(rsTemp1.Fields("unit").Value) Then
                        munit = rsTemp1.Fields("unit").Value

                    End If
                    If Not IsDBNull(rsTemp1.Fields("aunit").Value) Then
                        aunit = rsTemp1.Fields("aunit").Value

                    End If
                    If Not IsDBNull(rsTemp1.Fields("sunit").Value) Then
                        sunit = rsTemp1.Fields("sunit").Value

                    End If
                    ' The unit choice picks the quantity pair: saleqty and salereturnqty for Main,
                    ' the aqty pair for Alternate and the sqty pair for Sub. If ReportFilters(12)
                    ' matches none, both quantities stay zero and every sale type then drops the
                    ' row on its zero check.
                    If ReportFilters(12) = "Main" Then
                        If Not IsDBNull(rsTemp1.Fields("saleqty").Value) Then
                            sum_saleqty = rsTemp1.Fields("saleqty").Value
                        End If
                        If Not IsDBNull(rsTemp1.Fields("salereturnqty").Value) Then
                            sum_salereturnqty = rsTemp1.Fields("salereturnqty").Value
                        End If
                    ElseIf ReportFilters(12) = "Alternate" Then
                        If Not IsDBNull(rsTemp1.Fields("saleaqty").Value) Then
                            sum_saleqty = rsTemp1.Fields("saleaqty").Value
                        End If
                        If Not IsDBNull(rsTemp1.Fields("salereturnaqty").Value) Then
                            sum_salereturnqty = rsTemp1.Fields("salereturnaqty").Value
                        End If
                    ElseIf ReportFilters(12) = "Sub" Then
                        If Not IsDBNull(rsTemp1.Fields("salesqty").Value) Then
                            sum_saleqty = rsTemp1.Fields("salesqty").Value
                        End If
                        If Not IsDBNull(rsTemp1.Fields("salereturnsqty").Value) Then
                            sum_salereturnqty = rsTemp1.Fields("salereturnsqty").Value
                        End If
                    End If


                    ' Amounts do not depend on the unit choice; they always come from the v151
                    ' sums.
                    If Not IsDBNull(rsTemp1.Fields("saleamt").Value) Then
                        sum_saleamt = rsTemp1.Fields("saleamt").Value
                    End If
                    If Not IsDBNull(rsTemp1.Fields("salereturnamt").Value) Then
                        sum_salereturnamt = rsTemp1.Fields("salereturnamt").Value
                    End If
                    ' Both averages are computed before the sale type is known. As Double
                    ' divisions they give Infinity or NaN rather than an error when a quantity is
                    ' zero, and the zero checks below keep such values out of the rows that show
                    ' them.
                    sum_avgprice = sum_saleamt / sum_saleqty
                    sum_avgnetprice = sum_salereturnamt / sum_salereturnqty
                    If Not IsDBNull(rsTemp1.Fields("salegst").Value) Then
                        sum_nettsalegst = rsTemp1.Fields("salegst").Value
                    End If
                    If Not IsDBNull(rsTemp1.Fields("salereturngst").Value) Then
                        sum_gst = rsTemp1.Fields("salereturngst").Value
                    End If
                    ' salevchcount lands in sum_salereturnvch and salereturnvchcount in sum_sale1,
                    ' matching the pairing used in the item-wise layout.
                    If Not IsDBNull(rsTemp1.Fields("salevchcount").Value) Then
                        sum_salereturnvch = rsTemp1.Fields("salevchcount").Value
                    End If
                    If Not IsDBNull(rsTemp1.Fields("salereturnvchcount").Value) Then
                        sum_sale1 = rsTemp1.Fields("salereturnvchcount").Value
                    End If
                    ' Here the sale quantity keeps its stored sign, and net is sale plus return,
                    ' shown negated. For example, saleqty -10 and salereturnqty 4 give net -6,
                    ' shown as 6. Amounts 500 and 200 give a net amount of 300, and the net
                    ' average 300 / -6 = -50 is shown as 50.
                    sum_netqty = sum_saleqty + sum_salereturnqty
                    sum_netsaleamt = sum_saleamt - sum_salereturnamt
                    sum_netavgprice = sum_netsaleamt / sum_netqty
                    ' Net GST adds sale and return GST and is shown negated. sum_netvch takes only
                    ' the sale voucher count.
                    sum_netgst = sum_nettsalegst + sum_gst
                    sum_netvch = sum_salereturnvch
                    ' Return quantity, average price and GST are shown as they are stored, without
                    ' the negation the sale figures get.
                    If ReportFilters(14) = "Sales Return Only" Then
                        If sum_salereturnqty <> 0 And sum_salereturnamt <> 0 Then

                            ttmp(mm) = iname1
                            mm = mm + 1
                            If ReportFilters(12) = "Main" Then
                                ttmp(mm) = munit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Alternate" Then
                                ttmp(mm) = aunit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Sub" Then
                                ttmp(mm) = sunit
                                mm = mm + 1
                            End If
                            If ReportFilters(14) = "Sales Return Only" Then
                                If sum_salereturnqty <> 0 And sum_salereturnamt <> 0 Then
                                    ttmp(mm) = fg(sum_salereturnqty, 2)
                                    If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                    Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnqty, 2)
                                    mm = mm + 1
                                    If ReportFilters(11) = "Y" Then
                                        ttmp(mm) = fg(sum_salereturnamt, 2)
                                        If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                        Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnamt, 2)
                                        mm = mm + 1
                                        ttmp(mm) = fg(sum_avgnetprice, 2)
                                        mm = mm + 1
                                    End If
                                    If ReportFilters(15) = "Y" Then
                                        ttmp(mm) = fg(sum_gst, 2)
                                        If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                        Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_gst, 2)
                                        mm = mm + 1
                                    End If
                                    If ReportFilters(16) = "Y" Then
                                        ' The return count comes from sum_sale1, filled from
                                        ' salereturnvchcount.
                                        ttmp(mm) = sum_sale1
                                        mm = mm + 1
                                    End If
                                End If

                            End If
                            mlisrno = New ListViewItem(ttmp)
                            ' The Tag opens with SalesItemWiseStandardDateVoucherWise1 and passes
                            ' the item name, filter modes, Date-Wise, two empty fields, the date
                            ' range, Name, the unit, amount and GST flags, N, the sale type and
                            ' the item code. The party and MC group and name slots are empty
                            ' strings here; only the Sales Only tag fills them from ReportFilters
                            ' 4, 5, 7 and 8.
                            mlisrno.Tag = "SalesItemWiseStandardDateVoucherWise1;" & iname1 & ";" & ReportFilters(3) & ";" & "" & ";" & "" & ";" & ReportFilters(6) & ";" & "" & ";" & "" & ";" & "Date-Wise" & ";" & ";" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Name" & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";" & "N" & ";" & ReportFilters(14) & ";" & rsTemp1.Fields("mastercode1").Value & ";"
                            MastList.Items.Add(mlisrno)
                        End If

                    ElseIf ReportFilters(14) = "Sales Only" Then
                        ' Sales Only keeps items whose chosen sale quantity and sale amount are
                        ' both non-zero. That also keeps the average price division away from a
                        ' zero quantity.
                        If sum_saleqty <> 0 And sum_saleamt <> 0 Then
                            ttmp(mm) = iname1
                            mm = mm + 1
                            If ReportFilters(12) = "Main" Then
                                ttmp(mm) = munit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Alternate" Then
                                ttmp(mm) = aunit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Sub" Then
                                ttmp(mm) = sunit
                                mm = mm + 1
                            End If
                            ' Sale quantity is negated for the cell and for the footer. A saleqty
                            ' of -10 shows as 10 and adds 10 to its total.
                            ttmp(mm) = fg(sum_saleqty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                            Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_saleqty * -1), 2)
                            mm = mm + 1
                            If ReportFilters(11) = "Y" Then
                                ttmp(mm) = fg(sum_saleamt, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_saleamt, 2)
                                mm = mm + 1
                                ' sum_avgprice is amount over the stored quantity, 500 / -10 =
                                ' -50, so it is negated to show 50.
                                ttmp(mm) = fg(sum_avgprice * -1, 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                ' The sale GST from GSTSummary is negated both in the cell and in
                                ' its footer total.
                                ttmp(mm) = fg(sum_nettsalegst * -1, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_nettsalegst * -1), 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(16) = "Y" Then
                                ttmp(mm) = sum_salereturnvch
                                mm = mm + 1
                            End If
                            mlisrno = New ListViewItem(ttmp)
                            ' Unlike the other summarized tags, this one carries the party and MC
                            ' group and name values from ReportFilters 4, 5, 7 and 8.
                            mlisrno.Tag = "SalesItemWiseStandardDateVoucherWise1;" & iname1 & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Date-Wise" & ";" & ";" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Name" & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";" & "N" & ";" & ReportFilters(14) & ";" & rsTemp1.Fields("mastercode1").Value & ";"
                            MastList.Items.Add(mlisrno)
                        End If
                    ElseIf ReportFilters(14) = "Net Sale" Then
                        ' Net Sale keeps items whose net quantity and net amount are both
                        ' non-zero. An item whose returns exactly cancel its sales in quantity is
                        ' dropped.
                        If sum_netqty <> 0 And sum_netsaleamt <> 0 Then
                            ttmp(mm) = iname1
                            mm = mm + 1
                            If ReportFilters(12) = "Main" Then
                                ttmp(mm) = munit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Alternate" Then
                                ttmp(mm) = aunit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Sub" Then
                                ttmp(mm) = sunit
                                mm = mm + 1
                            End If
                            ' The net quantity is negated: -6 shows as 6 and adds 6 to its footer
                            ' total.
                            ttmp(mm) = fg(sum_netqty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                            Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_netqty * -1), 2)
                            mm = mm + 1
                            If ReportFilters(11) = "Y" Then
                                ttmp(mm) = fg(sum_netsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_netsaleamt, 2)
                                mm = mm + 1
                                ttmp(mm) = fg(sum_netavgprice * -1, 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                ' Net GST, the sale GST plus the return GST, is negated for the
                                ' cell and the footer.
                                ttmp(mm) = fg(sum_netgst * -1, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_netgst * -1), 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(16) = "Y" Then
                                ' The count cell shows only the sale voucher count, since
                                ' sum_netvch was set from sum_salereturnvch.
                                ttmp(mm) = sum_netvch
                                mm = mm + 1
                            End If
                            mlisrno = New ListViewItem(ttmp)
                            mlisrno.Tag = "SalesItemWiseStandardDateVoucherWise1;" & iname1 & ";" & ReportFilters(3) & ";" & "" & ";" & "" & ";" & ReportFilters(6) & ";" & "" & ";" & "" & ";" & "Date-Wise" & ";" & ";" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Name" & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";" & "N" & ";" & ReportFilters(14) & ";" & rsTemp1.Fields("mastercode1").Value & ";"
                            MastList.Items.Add(mlisrno)
                        End If
                    ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                        ' The combined type uses the same net test as Net Sale, so an item is
                        ' shown only when its net quantity and net amount are both non-zero.
                        If sum_netqty <> 0 And sum_netsaleamt <> 0 Then
                            ttmp(mm) = iname1
                            mm = mm + 1
                            If ReportFilters(12) = "Main" Then
                                ttmp(mm) = munit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Alternate" Then
                                ttmp(mm) = aunit
                                mm = mm + 1
                            ElseIf ReportFilters(12) = "Sub" Then
                                ttmp(mm) = sunit
                                mm = mm + 1
                            End If
                            ' The sale quantity is negated, the return quantity is shown as
                            ' stored, and the net is negated. With -10 and 4 the cells read 10, 4
                            ' and 6.
                            ttmp(mm) = fg(sum_saleqty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                            Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_saleqty * -1), 2)
                            mm = mm + 1
                            ttmp(mm) = fg(sum_salereturnqty, 2)
                            If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                            Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnqty, 2)
                            mm = mm + 1
                            ttmp(mm) = fg(sum_netqty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                            Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_netqty * -1), 2)
                            mm = mm + 1
                            If ReportFilters(11) = "Y" Then
                                ' The three amount cells are written unsigned: 500, 200 and a net
                                ' of 300, each adding to its own footer slot.
                                ttmp(mm) = fg(sum_saleamt, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_saleamt, 2)
                                mm = mm + 1
                                ttmp(mm) = fg(sum_salereturnamt, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_salereturnamt, 2)
                                mm = mm + 1
                                ttmp(mm) = fg(sum_netsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + sum_netsaleamt, 2)
                                mm = mm + 1
                                ttmp(mm) = fg(sum_netavgprice * -1, 2)
                                mm = mm + 1
                            End If
                            If ReportFilters(15) = "Y" Then
                                ttmp(mm) = fg(sum_netgst * -1, 2)
                                If Len(Trim(Throw_Total_Footer(mm))) = 0 Then Throw_Total_Footer(mm) = 0
                                Throw_Total_Footer(mm) = fg(Throw_Total_Footer(mm) + (sum_netgst * -1), 2)
                                mm = mm + 1
                            End If
                            ' The sale count goes first and the return count second, matching the
                            ' order of the two count columns.
                            If ReportFilters(16) = "Y" Then
                                ttmp(mm) = sum_salereturnvch
                                mm = mm + 1
                                ttmp(mm) = sum_sale1
                                mm = mm + 1
                            End If
                            mlisrno = New ListViewItem(ttmp)
                            mlisrno.Tag = "SalesItemWiseStandardDateVoucherWise1;" & iname1 & ";" & ReportFilters(3) & ";" & "" & ";" & "" & ";" & ReportFilters(6) & ";" & "" & ";" & "" & ";" & "Date-Wise" & ";" & ";" & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & "Name" & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(15) & ";" & "N" & ";" & ReportFilters(14) & ";" & rsTemp1.Fields("mastercode1").Value & ";"
                            MastList.Items.Add(mlisrno)
                        End If
                    End If
                    rsTemp1.MoveNext()
                End While


            End If
            ' Reached after either layout finishes. tmpentercnt and reportAbort are set, the
            ' progress bar is hidden, and DoEvents lets pending window messages run. Because
            ' reportAbort stays True afterwards, a caller has to clear it before another build, or
            ' the first loop check ends that build at once.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub


End Class
