' Builds the purchase return register in a ListView: one call either stops a report that is
' already running or, if none is, lays out the columns switched on in ReportFilters, fills the
' header labels and queries the vouchers that match the chosen accounts, return type, series and
' date range. For each voucher a second query fetches its item lines and GST sums. Cells are then
' written by a running column index, and the Throw_Total_Footer entry at that same index
' accumulates the column's total. Cancelled vouchers become one coloured row, and optional
' narration rows follow each voucher. Progress and stopping rely on the shared
' AppGlobals.reportAbort flag, which the row loop checks after each DoEvents and which this method
' sets to True before it returns.
Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters is read by position. 0 picks the account scope (ONE, ALL, GROUP, SELECTED,
    ''' CATEGORY), 1 is the group name and 2 the account or category name. 3 and 4 give the return
    ''' type scope and name, 5 the series name, and 6 and 7 the date range. 8 is the master1 column
    ''' shown as party name. 9 to 14, 16 and 17 are Y/N switches for the optional columns,
    ''' narration, line-wise output and cancelled vouchers. ReportReload is ByRef, so the caller
    ''' sees it turn True once a build starts.
    ''' </summary>
    Sub loadPurchaseReturnRegister2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' MainModule is this same instance; every FormatN2 call below goes through it.
        Dim MainModule As MixReport = Me
        ' tmprow numbers the voucher being processed, starting at 1, and only drives the progress
        ' bar.
        Dim tmprow As Long
        ' A call made while a report is loaded and RefreshReport is ticked builds nothing. It only
        ' raises the abort flags, so a row loop that checks reportAbort leaves at its next pass.
        If RefreshReport.Checked = True And ReportReload = True Then
            ''SET THE TERMISNATION VARIABLE AUTOMATICALLY
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            ''END
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before control returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks a report as loaded, so a later call with RefreshReport ticked takes the stop
            ' branch instead of rebuilding.
            ReportReload = True
            ''FIX THE HEADINGS
            LableHading.Text = "Purchase Return Register"
            ''CLEAR THE LISTVIEW 
            MastList.Items.Clear()
            ' Columns are cleared as well as items because this run's filter switches decide the
            ' column set.
            MastList.Columns.Clear()
            MastList.Refresh()
            ''CLEAR ALL HEADER AND FOOTER
            setHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim vrBlNo As Integer
            ' tmpmain holds the vchcode of the last voucher whose first row was written in summary
            ' mode. It is converted from this string to a large start value, so the first item row
            ' compares unequal to it.
            Dim tmpmain As Double = "99999999999.99"
            vrBlNo = 0
            ' Column order here must match the order TmpItems is filled below, because cells go in
            ' by position. Date, Vch No and Party Name always take indexes 0 to 2.
            MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 420, HorizontalAlignment.Left)
            ' GST No and Mobile No each shift every later column by one. With both on, Purchase
            ' Return Type is index 5 and Total Bill Amount 6; with neither they are 3 and 4.
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            If ReportFilters(10) = "Y" Then MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
            ''HERE WE ADD THE COLUMN HEADINGS OF THE LIST SELECTED BY THE USER
            MastList.Columns.Add("Purchase Return Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Bill Amount", 240, HorizontalAlignment.Right)
            ' The item columns (switch 12) are added before the tax columns (switch 11), and the
            ' fill code below keeps that same order.
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Total Taxable Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
                ''Check State: IsUnionState
                If AppGlobals.Comp_UTState Then
                    MastList.Columns.Add("UTSGST Amt", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            End If
            ' Switch 13 adds two name/amount pairs, filled from the salesaccount, salesamt,
            ' taxaccount and taxamount fields of the item query.
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Purchase Return Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Purchase Return Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
            End If
            ''END
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ''WORK ON THE QUERY ACCORDING TO THE FILTERS SET BY THE USER
            applyListViewSettingsOnList("PurchaseReturnRegister", MastList)
            ' Slots 0 to 23 give 24 cells. The widest layout uses 20: 3 fixed, 2 contact, type and
            ' total, 4 item, 5 tax and 4 account columns.
            Dim TmpItems(23) As String
            Dim tmpitm As ListViewItem
            ' othadd holds the absolute value of the item query's OtherAmt, which is subtracted
            ' from GrandTotal to give the Other Amt column.
            Dim othadd As Double = 0
            ' othloopi is the running column index. It also indexes Throw_Total_Footer, so each
            ' total lands under its own column.
            Dim othloopi As Double
            ''FIX THE HEADINGS
            setHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ''FIXING THE HEADER2
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"


            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If
            ' Any return type scope other than ONE is shown as All and adds no v3 restriction to
            ' the query.
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Purchase Return Type : " & ReportFilters(4)
            Else
                Lbl_Header3.Text = "Purchase Return Type : All"
            End If
            Lbl_Header4.Text = "Series Name : " & ReportFilters(5)
            ' The English date type shows both dates through ShDate; any other type formats the
            ' CDate values as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = EnglishDateType Then '' ENGLISH
                Lbl_Header5.Text = "Date From : " & ShDate(ReportFilters(6)) & " To : " & ShDate(ReportFilters(7))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            ' One row per voucher from tran1. The series, party and return type names are looked
            ' up from master1 by correlated subqueries on the voucher's own codes.
            Dim strSqlQuery = "select dated,vchno,vchcode,amount as GrandTotal,seriescode,Cancelled "
            strSqlQuery = strSqlQuery & ",(select name from master1 where code in (tran1.seriescode)) as series"
            ' ReportFilters(8) is placed into the SQL as a column name, so it decides which
            ' master1 field appears as the party name.
            strSqlQuery = strSqlQuery & ",(select " & ReportFilters(8) & " from master1 where code in (tran1.v1)) as AccountName "
            strSqlQuery = strSqlQuery & ",(select name from master1 where code in (tran1.v3)) as SalePurType"
            ' GstNo and MobileNo exist in the result only when their switches are Y, and the fill
            ' code reads them only under the same switches.
            If ReportFilters(9) = "Y" Then strSqlQuery = strSqlQuery & ",(select t10 from master1 where code in (tran1.v1)) as GstNo "
            If ReportFilters(10) = "Y" Then strSqlQuery = strSqlQuery & ",(select t18 from master1 where code in (tran1.v1)) as MobileNo"

            strSqlQuery = strSqlQuery & "   from tran1 where vchtype=10 "
            ' Only the exact value N drops cancelled vouchers; any other value keeps them for the
            ' Cancelled branch below.
            If ReportFilters(17) = "N" Then strSqlQuery = strSqlQuery & " and Cancelled = 0 "
            ' The All Series text adds no restriction; any other name is converted to its series
            ' code before it goes into the SQL.
            If ReportFilters(5) = "--All Series--" Then       '--- ALL SERIES ---
                strSqlQuery = strSqlQuery & ""
            Else
                strSqlQuery = strSqlQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  "
            End If
            ' Each account scope adds its own v1 restriction; ALL adds none. Every scope repeats
            ' the same v3 restriction when the type scope is ONE. For GROUP, -1 is appended after
            ' the member codes, so an empty group still gives the valid list (-1).
            If ReportFilters(0) = "ONE" Then
                'Add the Account Restriction in the Query
                strSqlQuery = strSqlQuery & " and v1 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
                If ReportFilters(3) = "ONE" Then
                    strSqlQuery = strSqlQuery & " and v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters(0) = "ALL" Then
                If ReportFilters(3) = "ONE" Then
                    strSqlQuery = strSqlQuery & " and v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters(0) = "GROUP" Then
                'Add the Account Group Restriction in the Query
                strSqlQuery = strSqlQuery & " and v1 in (" & GetGroupMemberCodes(ReportFilters(1), False) & "-1)"
                If ReportFilters(3) = "ONE" Then
                    strSqlQuery = strSqlQuery & " and v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If

                ''SELECTED
            ElseIf ReportFilters(0) = "SELECTED" Then
                'Add the Selected Accounts Restriction in the Query
                strSqlQuery = strSqlQuery & " and v1 in (" & AppGlobals.TempSelectedAccount & ")"
                If ReportFilters(3) = "ONE" Then
                    strSqlQuery = strSqlQuery & " and v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If

                ''CATEGORY WISE
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' Category scope keeps only vouchers whose party appears under that category code
                ' in mastercategory.
                strSqlQuery = strSqlQuery & " and v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
                If ReportFilters(3) = "ONE" Then
                    strSqlQuery = strSqlQuery & " and v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")"
                End If
            End If
            ' Both bounds are inclusive, and Date2Str turns the CDate values into the form
            ' compared with dated.
            strSqlQuery = strSqlQuery & " and dated >= " & Date2Str(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & Date2Str(CDate(ReportFilters(7)), 0, False) & "  "
            ' Rows come in date order, with ties broken by voucher number and then code.
            strSqlQuery = strSqlQuery & " order by dated,vchno,vchcode"
            Dim tmpRs As New ADODB.Recordset
            ' RecordCount is read both to skip the loop on an empty result and to scale the
            ' progress bar.
            tmpRs = QueryExecutor.RunSqlQueryReturn(strSqlQuery, 1)
            tmprow = 1
            ' With no vouchers, the list keeps only its columns and the footers stay as
            ' setHeaderFooterText left them.
            If tmpRs.RecordCount > 0 Then
                While tmpRs.EOF = False
                    ' DoEvents keeps the form responsive and lets a click re-enter this method and
                    ' raise reportAbort. Progress is tmprow over RecordCount as a percentage, and
                    ' tmprow is incremented after each update; for 4 vouchers the bar shows 25,
                    ' 50, 75 and 100.
                    System.Windows.Forms.Application.DoEvents()
                    ' reportAbort must be False when the loop starts, or it exits before adding
                    ' any row; this method never clears it.
                    If AppGlobals.reportAbort Then Exit While
                    ''UPDATE THE PROGRESS BAR
                    PrgressBar.Value = (tmprow / tmpRs.RecordCount) * 100
                    ''END
                    ''INCREMENT THE ROW COUNTER
                    tmprow = tmprow + 1
                    ' All cells are blanked once per voucher, so a previous voucher's values
                    ' cannot show in columns this voucher leaves empty. Within one voucher they
                    ' are not blanked between item rows, but each row overwrites every position up
                    ' to its final othloopi.
                    TmpItems(0) = "" : TmpItems(1) = "" : TmpItems(2) = "" : TmpItems(3) = "" : TmpItems(4) = "" : TmpItems(5) = "" : TmpItems(6) = "" : TmpItems(7) = "" : TmpItems(8) = "" : TmpItems(9) = "" : TmpItems(10) = ""
                    TmpItems(11) = "" : TmpItems(12) = "" : TmpItems(13) = "" : TmpItems(14) = "" : TmpItems(15) = "" : TmpItems(16) = "" : TmpItems(17) = "" : TmpItems(18) = "" : TmpItems(19) = "" : TmpItems(20) = "" : TmpItems(21) = "" : TmpItems(22) = ""

                    ''NORMAL
                    If tmpRs.Fields("Cancelled").value = 0 Then
                        Dim strqrygstlist As String
                        ' The outer query adds OtherAmt as the sum of the four GST totals. In SQL
                        ' a NULL in any of them makes OtherAmt NULL, which the loop then treats as
                        ' 0.
                        strqrygstlist = "SELECT *,((TotalTaxableAmt+TotalIgstAmt+TotalCgstAmt+TotalSgstAmt) ) as OtherAmt FROM ("

                        strqrygstlist = strqrygstlist & "select "
                        strqrygstlist = strqrygstlist & " dated,vchno,vchcode"
                        ' Each total is a correlated subquery on gstsummary keyed by voucher code,
                        ' so the same figures repeat on every item row of that voucher.
                        strqrygstlist = strqrygstlist & ",(select sum(taxamt) from gstsummary where vchcode=tran2.vchcode group by vchcode  ) as TotalTaxableAmt  "
                        strqrygstlist = strqrygstlist & ",(select sum(igstamt) from gstsummary where vchcode=tran2.vchcode group by vchcode )  as TotalIgstAmt "
                        strqrygstlist = strqrygstlist & ",(select sum(cgstamt) from gstsummary where vchcode=tran2.vchcode  group by vchcode)  as TotalCgstAmt "
                        strqrygstlist = strqrygstlist & ",(select  sum(sgstamt) from gstsummary where vchcode=tran2.vchcode group by vchcode )  as TotalSgstAmt "
                        strqrygstlist = strqrygstlist & ",(select sum(t.v3)*-1 from tran2 as t  where t.trantype=2 and t.vchcode=tran2.vchcode group by t.vchcode  ) as OtherAmt5 "
                        ' Item name, material centre, qty and price are selected only when switch
                        ' 12 is Y; qty is v145 with its sign flipped.
                        If ReportFilters(12) = "Y" Then   '' FOR IF ITEM & QTY & RATE 
                            strqrygstlist = strqrygstlist & ",(select Name from master1 where code =tran2.mastercode2) as MaterialCentre "
                            strqrygstlist = strqrygstlist & ",(select name from master1 where code=tran2.mastercode1) as ItemName "
                            strqrygstlist = strqrygstlist & ",v145*-1 as qty,v2 as price "
                        End If
                        If ReportFilters(13) = "Y" Then
                            ' The top 1 subquery picks one account name even when several lines
                            ' qualify, while the amount subquery sums all of them. Both look only
                            ' at trantype 0 lines of this voucher whose account sits under the
                            ' given parentgrp in master1.
                            strqrygstlist = strqrygstlist & ",  (select name from master1 where code =(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =122) and t1.vchcode=tran2.vchcode and t1.trantype=0  )) as salesaccount"
                            strqrygstlist = strqrygstlist & ",(select sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =122) and t1.vchcode=tran2.vchcode  and t1.trantype=0  ) as salesamt"
                            strqrygstlist = strqrygstlist & ",(select name from master1 where code =(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran2.vchcode and t1.trantype=0  )) as taxaccount"
                            strqrygstlist = strqrygstlist & ",(select sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran2.vchcode  and t1.trantype=0  ) as taxamount "
                        End If
                        ' Only item lines (trantype 1) with mastercode2 > 0 are read. A voucher with no such
                        ' row adds no list row and its GrandTotal is not added to the footer.
                        strqrygstlist = strqrygstlist & " from tran2 where vchtype=10 and mastercode2>0 and trantype=1 and vchcode=" & tmpRs.Fields("vchcode").value & " "
                        ' With item detail off, grouping on vchcode, dated and vchno folds the
                        ' item lines into one row per voucher. With it on, each item line is its
                        ' own row in srno order.
                        If ReportFilters(12) = "N" Then  '' FOR IF ITEM & QTY & RATE N
                            strqrygstlist = strqrygstlist & " group by vchcode,dated,vchno order by vchcode"
                        Else
                            strqrygstlist = strqrygstlist & "  order by vchcode,srno"
                        End If

                        strqrygstlist = strqrygstlist & "  ) as v"
                        Dim tmprsgstlist As New ADODB.Recordset
                        tmprsgstlist = QueryExecutor.RunSqlQueryReturn(strqrygstlist, 1)
                        ' One pass per item row of the current voucher, or once when the lines
                        ' were grouped.
                        While tmprsgstlist.EOF = False
                            ''INITIALIZE THE ARRAY VALUES
                            othloopi = 0
                            ' OtherAmt is made positive. For example, GrandTotal 1180 with taxable
                            ' 1000 and IGST 180 gives OtherAmt 1180, so othadd is 1180 and Other
                            ' Amt shows 0.00; an OtherAmt of -1180 also gives othadd 1180.
                            If IsDBNull(tmprsgstlist.Fields("OtherAmt").value) Then
                                othadd = 0
                            ElseIf tmprsgstlist.Fields("OtherAmt").value > 0 Then
                                othadd = tmprsgstlist.Fields("OtherAmt").value
                            Else
                                othadd = tmprsgstlist.Fields("OtherAmt").value * (-1)
                            End If


                            ' In line-wise mode every item row repeats the voucher columns and
                            ' adds GrandTotal and the GST sums to the footers again. A voucher
                            ' with three item rows therefore adds its GrandTotal three times.
                            If ReportFilters(16) = "Y" Then  ''IF REEP LINE WISE
                                TmpItems(0) = Format(tmpRs.Fields("dated").value, "dd-MM-yyyy")
                                TmpItems(1) = Trim(tmpRs.Fields("vchno").value)
                                If IsDBNull(tmpRs.Fields("AccountName").value) Then
                                    TmpItems(2) = ""
                                Else
                                    TmpItems(2) = tmpRs.Fields("AccountName").value
                                End If
                                othloopi = 3
                                If ReportFilters(9) = "Y" Then
                                    TmpItems(othloopi) = tmpRs.Fields("GstNo").value
                                    othloopi += 1
                                End If
                                If ReportFilters(10) = "Y" Then
                                    TmpItems(othloopi) = tmpRs.Fields("MobileNo").value
                                    othloopi += 1
                                End If
                                TmpItems(othloopi) = tmpRs.Fields("SalePurType").value
                                othloopi += 1
                                TmpItems(othloopi) = MainModule.FormatN2(tmpRs.Fields("GrandTotal").value, 2)
                                ' A blank footer entry is seeded with 0 so CDbl can read it. The
                                ' running total is kept as the formatted string and converted back
                                ' on each addition.
                                If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmpRs.Fields("GrandTotal").value), 2)
                                othloopi += 1
                                If ReportFilters(12) = "Y" Then
                                    ' Item cells are assigned straight from the item query; qty
                                    ' and rate also add to their footers.
                                    TmpItems(othloopi) = tmprsgstlist.Fields("ItemName").value
                                    othloopi += 1
                                    TmpItems(othloopi) = tmprsgstlist.Fields("MaterialCentre").value
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("qty").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("qty").value), 2)
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("price").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    ' Rate is summed into its footer exactly like Qty.
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("price").value), 2)
                                    othloopi += 1
                                End If

                                If ReportFilters(11) = "Y" Then
                                    Dim tmpGrandTotal As Double = 0
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalTaxableAmt").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalTaxableAmt").value), 2)
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalIgstAmt").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalIgstAmt").value), 2)
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalCgstAmt").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalCgstAmt").value), 2)
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalSgstAmt").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalSgstAmt").value), 2)
                                    othloopi += 1
                                    ' Other Amt is GrandTotal minus othadd. When OtherAmt is NULL
                                    ' here, othadd is 0 and the cell shows the full GrandTotal;
                                    ' the summary branch shows 0.00 instead.
                                    tmpGrandTotal = CDbl(tmpRs.Fields("GrandTotal").value) - othadd
                                    TmpItems(othloopi) = MainModule.FormatN2(tmpGrandTotal, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + tmpGrandTotal, 2)
                                    othloopi += 1
                                End If

                                If ReportFilters(13) = "Y" Then
                                    ' A NULL account name or amount leaves a blank cell and no
                                    ' footer change, but the index still advances so later columns
                                    ' stay aligned.
                                    If Not IsDBNull(tmprsgstlist.Fields("salesaccount").value) Then
                                        TmpItems(othloopi) = tmprsgstlist.Fields("salesaccount").value
                                        othloopi += 1
                                    Else
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                    End If

                                    If Not IsDBNull(tmprsgstlist.Fields("salesamt").value) Then
                                        TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("salesamt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                        Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("salesamt").value), 2)
                                        othloopi += 1
                                    Else
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                    End If
                                    If Not IsDBNull(tmprsgstlist.Fields("taxaccount").value) Then
                                        TmpItems(othloopi) = tmprsgstlist.Fields("taxaccount").value
                                        othloopi += 1
                                    Else
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                    End If


                                    If Not IsDBNull(tmprsgstlist.Fields("taxamount").value) Then
                                        TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("taxamount").value, 2)
                                        If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                        Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("taxamount").value), 2)
                                        othloopi += 1
                                    Else
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                    End If
                                End If
                                ' The Tag holds vchcode and seriescode, each followed by a
                                ' semicolon; narration rows get no Tag.
                                tmpitm = New ListViewItem(TmpItems)
                                tmpitm.Tag = tmpRs.Fields("Vchcode").value & ";" & tmpRs.Fields("seriescode").value & ";"
                                MastList.Items.Add(tmpitm)
                            Else
                                ''IF REP LINE WISE NO  
                                If tmpmain <> tmprsgstlist.Fields("vchcode").value Then
                                    TmpItems(0) = Format(tmpRs.Fields("dated").value, "dd-MM-yyyy")
                                    TmpItems(1) = Trim(tmpRs.Fields("vchno").value)
                                    If IsDBNull(tmpRs.Fields("AccountName").value) Then
                                        TmpItems(2) = ""
                                    Else
                                        TmpItems(2) = tmpRs.Fields("AccountName").value
                                    End If
                                    othloopi = 3
                                    If ReportFilters(9) = "Y" Then
                                        TmpItems(othloopi) = tmpRs.Fields("GstNo").value
                                        othloopi += 1
                                    End If
                                    If ReportFilters(10) = "Y" Then
                                        TmpItems(othloopi) = tmpRs.Fields("MobileNo").value
                                        othloopi += 1
                                    End If
                                    TmpItems(othloopi) = tmpRs.Fields("SalePurType").value
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmpRs.Fields("GrandTotal").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmpRs.Fields("GrandTotal").value), 2)
                                    othloopi += 1
                                Else
                                    ''ELSE IF REP THEN SHOW BLANK RECORD
                                    TmpItems(0) = "" : TmpItems(1) = "" : TmpItems(2) = "" : othloopi = 3
                                    If ReportFilters(9) = "Y" Then
                                        TmpItems(othloopi) = " "
                                        othloopi += 1
                                    End If
                                    If ReportFilters(10) = "Y" Then
                                        TmpItems(othloopi) = " "
                                        othloopi += 1
                                    End If
                                    TmpItems(othloopi) = ""
                                    othloopi += 1
                                    TmpItems(othloopi) = ""
                                    othloopi += 1
                                End If

                                ' Item cells and the qty and rate footers are filled on every row,
                                ' whether it is first or a continuation.
                                If ReportFilters(12) = "Y" Then
                                    TmpItems(othloopi) = tmprsgstlist.Fields("ItemName").value
                                    othloopi += 1
                                    TmpItems(othloopi) = tmprsgstlist.Fields("MaterialCentre").value
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("qty").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("qty").value), 2)
                                    othloopi += 1
                                    TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("price").value, 2)
                                    If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                    Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("price").value), 2)
                                    othloopi += 1
                                End If


                                ' Same test as above, made again before tmpmain is updated, so the
                                ' tax and account columns follow the same first-row rule.
                                If tmpmain <> tmprsgstlist.Fields("vchcode").value Then
                                    If ReportFilters(11) = "Y" Then
                                        TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalTaxableAmt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                        Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalTaxableAmt").value), 2)
                                        othloopi += 1
                                        TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalIgstAmt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                        Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalIgstAmt").value), 2)
                                        othloopi += 1
                                        TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalCgstAmt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                        Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalCgstAmt").value), 2)
                                        othloopi += 1
                                        TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("TotalSgstAmt").value, 2)
                                        If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                        Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("TotalSgstAmt").value), 2)
                                        othloopi += 1
                                        ' A NULL OtherAmt here writes 0.00 and adds nothing to the
                                        ' Other Amt footer.
                                        If Not IsDBNull(tmprsgstlist.Fields("OtherAmt").value) Then
                                            TmpItems(othloopi) = MainModule.FormatN2(CDbl(tmpRs.Fields("GrandTotal").value) - othadd, 2)
                                            If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                            Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + (CDbl(tmpRs.Fields("GrandTotal").value) - othadd), 2)
                                            othloopi += 1
                                        Else
                                            TmpItems(othloopi) = MainModule.FormatN2(0, 2)
                                            If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                            Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + 0, 2)
                                            othloopi += 1
                                        End If
                                    End If

                                    If ReportFilters(13) = "Y" Then
                                        If Not IsDBNull(tmprsgstlist.Fields("salesaccount").value) Then
                                            TmpItems(othloopi) = tmprsgstlist.Fields("salesaccount").value
                                            othloopi += 1
                                        Else
                                            TmpItems(othloopi) = ""
                                            othloopi += 1
                                        End If

                                        If Not IsDBNull(tmprsgstlist.Fields("salesamt").value) Then
                                            TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("salesamt").value, 2)
                                            If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                            Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("salesamt").value), 2)
                                            othloopi += 1
                                        Else
                                            TmpItems(othloopi) = ""
                                            othloopi += 1
                                        End If
                                        If Not IsDBNull(tmprsgstlist.Fields("taxaccount").value) Then
                                            TmpItems(othloopi) = tmprsgstlist.Fields("taxaccount").value
                                            othloopi += 1
                                        Else
                                            TmpItems(othloopi) = ""
                                            othloopi += 1
                                        End If


                                        If Not IsDBNull(tmprsgstlist.Fields("taxamount").value) Then
                                            TmpItems(othloopi) = MainModule.FormatN2(tmprsgstlist.Fields("taxamount").value, 2)
                                            If Len(Trim(Throw_Total_Footer(othloopi))) = 0 Then Throw_Total_Footer(othloopi) = 0
                                            Throw_Total_Footer(othloopi) = MainModule.FormatN2(CDbl(Throw_Total_Footer(othloopi)) + CDbl(tmprsgstlist.Fields("taxamount").value), 2)
                                            othloopi += 1
                                        Else
                                            TmpItems(othloopi) = ""
                                            othloopi += 1
                                        End If
                                    End If
                                Else
                                    ' Continuation rows keep the five tax cells and four account
                                    ' cells blank, so positions match the columns.
                                    If ReportFilters(11) = "Y" Then

                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1

                                    End If
                                    If ReportFilters(13) = "Y" Then
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                        TmpItems(othloopi) = ""
                                        othloopi += 1
                                    End If
                                End If

                                ' tmpmain moves only when item detail is on. With it off, the
                                ' grouped query gives one row per voucher, tmpmain keeps its start
                                ' value and every row is a first row. With it on, a voucher with
                                ' code 57 and two items writes header cells on the first row, sets
                                ' tmpmain to 57, and blanks them on the second.
                                If ReportFilters(12) = "Y" Then
                                    tmpmain = tmprsgstlist.Fields("vchcode").value
                                End If
                                tmpitm = New ListViewItem(TmpItems)
                                tmpitm.Tag = tmpRs.Fields("Vchcode").value & ";" & tmpRs.Fields("seriescode").value & ";"
                                MastList.Items.Add(tmpitm)
                                ''END
                            End If
                            tmprsgstlist.MoveNext()
                        End While
                        ' The item recordset is closed once the current voucher's rows are
                        ' written.
                        tmprsgstlist.Close()

                    Else
                        ' A cancelled voucher shows only its date, number and the word Cancelled
                        ' in the party column. The type cell is set blank, the other cells are
                        ' still blank from the clearing above, no footer changes, and the row is
                        ' coloured.
                        TmpItems(0) = Format(tmpRs.Fields("dated").value, "dd-MM-yyyy")
                        TmpItems(1) = Trim(tmpRs.Fields("vchno").value)
                        TmpItems(2) = "Cancelled"
                        othloopi = 3
                        If ReportFilters(9) = "Y" Then
                            TmpItems(othloopi) = ""
                            othloopi += 1
                        End If
                        If ReportFilters(10) = "Y" Then
                            TmpItems(othloopi) = ""
                            othloopi += 1
                        End If
                        ''END
                        TmpItems(othloopi) = ""
                        tmpitm = New ListViewItem(TmpItems)
                        tmpitm.Tag = tmpRs.Fields("Vchcode").value & ";" & tmpRs.Fields("seriescode").value & ";"
                        tmpitm.ForeColor = Color.Chocolate
                        MastList.Items.Add(tmpitm)
                    End If
                    ''FOR ADDING NARRATION
                    If ReportFilters(14) = "Y" Then
                        Dim tmpNarration As New ADODB.Recordset
                        tmpNarration = QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & tmpRs.Fields("seriescode").value & ") as noofop from vchotherinfo as m where m.vchcode=" & tmpRs.Fields("vchcode").value & "", 1)
                        Dim tmploopINarration As Integer
                        Dim noofOptionFields As Integer
                        Dim tmpNarrationValue As String = ""
                        tmploopINarration = 0
                        noofOptionFields = 0
                        If tmpNarration.RecordCount > 0 Then
                            While tmpNarration.EOF = False
                                TmpItems(0) = "" : TmpItems(1) = "" : TmpItems(2) = "" : TmpItems(3) = "" : TmpItems(4) = "" : TmpItems(5) = "" : TmpItems(6) = "" : TmpItems(7) = "" : TmpItems(8) = "" : TmpItems(9) = "" : TmpItems(10) = ""
                                TmpItems(11) = "" : TmpItems(12) = "" : TmpItems(13) = "" : TmpItems(14) = "" : TmpItems(15) = "" : TmpItems(16) = "" : TmpItems(17) = "" : TmpItems(18) = "" : TmpItems(19) = "" : TmpItems(20) = "" : TmpItems(21) = "" : TmpItems(22) = ""
                                ' Each vchotherinfo row restarts the text at field 1, so only the
                                ' last row's text reaches the list. When noofop is 0 the loop is
                                ' skipped and the previous text is kept.
                                noofOptionFields = tmpNarration.Fields("noofop").value

                                For tmploopINarration = 1 To noofOptionFields
                                    If tmploopINarration = 1 Then
                                        tmpNarrationValue = MasterData.MasterOptFldCode2Name(tmpNarration.Fields("op" & tmploopINarration & "").value)
                                    Else
                                        tmpNarrationValue = tmpNarrationValue & " , " & MasterData.MasterOptFldCode2Name(tmpNarration.Fields("op" & tmploopINarration & "").value)
                                    End If
                                Next
                                ''MOVE THE RECORD POINTER
                                tmpNarration.MoveNext()
                            End While
                            tmpNarration.Close()
                            ''ASSIGN THE VALUE AND ADD THE ITEM
                            TmpItems(2) = tmpNarrationValue
                            ' The narration row reuses TmpItems, blanked inside the loop, so only
                            ' the Party Name cell holds text.
                            tmpitm = New ListViewItem(TmpItems)
                            tmpitm.ForeColor = Color.Green
                            MastList.Items.Add(tmpitm)
                        End If
                    End If

                    ' Moves to the next voucher only after its item, cancelled and narration rows
                    ' are all added.
                    tmpRs.MoveNext()
                End While
            End If
            tmpRs.Close()
        End If
        ' Both paths end here with the flags set and the progress bar hidden. A later build
        ' therefore finds reportAbort True unless it is cleared before its loop starts.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
