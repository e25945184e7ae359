' Builds the purchase register in a ListView. It lays out columns according to Y/N switches in
' ReportFilters, writes a summary of the filters into the header labels, and runs one SQL query
' that returns one row per voucher header. Depending on the switches, each voucher then becomes
' one of the following: a single bill row, one row per item line (read by a second query for that
' voucher), or a Cancelled marker row. An extra green row of optional-field names, read by a third
' query, may follow. Every amount written to column k is also added into Throw_Total_Footer(k), so
' the column order, the row-buffer order and the footer order must match. Progress and early
' stopping go through ProgressCounter and the shared ReportState flags.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position. Item 0 chooses the account filter mode (ONE, ALL, GROUP,
    ''' SELECTED, CATEGORY). Items 1, 2 and 4 carry the group name, the account/group/category value
    ''' and the type name. Item 3 is the type mode, 5 the series name, 6 and 7 the date range, and 8
    ''' the master1 column shown as the party name. Items 9 to 14, 16 and 17 are Y/N switches for
    ''' optional columns and row kinds. Labels, list and footer array are changed in place, and
    ''' ReportReload is ByRef so the caller sees it turned on.
    ''' </summary>
    Public Sub loadPurchaseRegister2(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and a load has already happened, no data is read. The
        ' method only runs the finishing steps, so the list from the previous run stays as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These are the same four finishing steps a normal run ends with: both ReportState
            ' flags set to True, progress bar hidden, pending UI messages processed.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            Dim LI As ListViewItem
            ' Set before any work, so that a later call with RefreshReport ticked takes the early
            ' branch above instead of loading again.
            ReportReload = True
            LableHading.Text = "Purchase Register"
            ' Items and columns are both cleared so that a re-run with different switches leaves
            ' no columns from the previous layout. Everything below rebuilds the list from
            ' nothing.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' setHeaderFooter is called once here, before the new columns exist, and again after
            ' they are built. The header label texts written further down replace whatever it left
            ' in Lbl_Header2 to Lbl_Header5.
            setHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Holds the vchcode of the previous item row in the one-row-per-voucher item layout.
            ' Because it starts at 99999999999.99, the first item row compared against it counts
            ' as the start of a new voucher, as long as no vchcode has that value.
            Dim tmp As Double = CDbl("99999999999.99")
            Dim ctr As Integer = 0
            ' Columns are added in exactly the order the row builders fill tmpArr. A column's
            ' index therefore equals both its tmpArr slot and its Throw_Total_Footer slot.
            ' Example: with GST off and mobile on, Date=0, Vch No=1, Party Name=2, Mobile No.=3,
            ' Purchase Type=4, Bill Amount=5.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 320, HorizontalAlignment.Left)
            ' ReportFilters(9) and (10) add the GST and mobile columns. Every row builder tests
            ' the same two items to decide whether to reserve the matching slots, so these tests
            ' must stay in step.
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Purchase Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill Amount", 240, HorizontalAlignment.Right)
            ' Item columns come straight after Bill Amount and before the tax columns, and the
            ' item row builders write in that order too. A change to the column order here must be
            ' repeated in every row builder below.
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
            End If
            ' The five tax columns appear together or not at all. Their values come from the
            ' per-voucher gstsummary sums and the derived Other Amt.
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Taxable Amount", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 100, HorizontalAlignment.Right)
                ' Only the heading depends on Comp_UTState. The value written into this slot is
                ' TotalSgstAmt in both cases.
                If ReportState.Comp_UTState = True Then
                    MastList.Columns.Add("UTGST Amt", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("SGST Amt", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
            End If
            ' Account breakup columns: the first and third hold names, the second and fourth hold
            ' sums. They are filled from the salesaccount, salesamt, taxaccount and taxamount
            ' columns of the main query.
            If ReportFilters.Item(13) = "Y" Then
                MastList.Columns.Add("Purchase Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Purchase Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
                MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
            End If
            ' Details view is what makes the columns and sub-items visible; grid lines and
            ' full-row selection only change appearance and selection.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' TabularIn receives the finished column set under the report name PurchaseRegister,
            ' after all optional columns have been added.
            TabularIn("PurchaseRegister", MastList)
            ' Row buffer with 24 slots (0 to 23). At most 20 columns can exist (3 fixed, 2
            ' contact, Purchase Type and Bill Amount, 4 item, 5 tax, 4 account), so no row writes
            ' past index 19. Each ListViewItem built from it gets one sub-item per slot, and only
            ' those under existing columns are shown.
            Dim tmpArr(23) As String
            ' Tax total of the current voucher as computed by the query. It is reloaded for each
            ' voucher that writes voucher-level cells and is used to derive the Other Amt column.
            Dim OtherAmt As Double = 0.0
            setHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            If ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters.Item(2)
            End If

            ' Only the mode ONE names a type. Any other value is shown as All, and no v3 condition
            ' is added later.
            If ReportFilters.Item(3) = "ONE" Then
                Lbl_Header3.Text = "Sales Type : " & ReportFilters.Item(4)
            Else
                Lbl_Header3.Text = "Sales Type : All"
            End If

            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(5)
            ' This test on Comp_CompanyDateType chooses between tmTrnDtTime and a fixed dd-MM-yyyy
            ' format. It is repeated for every date shown in the report, both here in the header
            ' and in each row.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & tmTrnDtTime(ReportFilters.Item(6)) & " To : " & tmTrnDtTime(ReportFilters.Item(7))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy")
            End If
            ' The inner query returns one row per tran1 voucher with vchtype 2, with name lookups
            ' and per-voucher sums as extra columns. The outer query adds OtherAmt as the sum of
            ' the four gstsummary totals. Under standard SQL, if any of those four sums is NULL,
            ' for example when the voucher has no gstsummary rows, OtherAmt is NULL as well.
            Dim strsql As String = "select *,(TotalTaxableAmt+TotalIgstAmt+TotalCgstAmt+TotalSgstAmt) as OtherAmt from (select dated,vchno,vchcode,amount as GrandTotal,seriescode,Cancelled,"
            strsql = strsql & "(select name from master1 where code in (tran1.seriescode)) as seriescode1,"
            ' ReportFilters(8) is inserted as a column name, so the party name cell shows
            ' whichever master1 field the caller chose for the voucher's v1 account.
            strsql = strsql & "(select  " & ReportFilters.Item(8) & "  from master1 where code in (tran1.v1)) as AccountName ,"
            ' These four lookups consider only tran2 lines of the same voucher with trantype 0.
            ' The first pair uses accounts whose master1 parentgrp is 122, the second pair uses
            ' parentgrp 118. Each name comes from the single line picked by top 1, while each
            ' amount sums all matching lines.
            strsql = strsql & "(select name from master1 where code =(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =122) and t1.vchcode=tran1.vchcode and t1.trantype=0  )) as salesaccount,"
            strsql = strsql & "(select  sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =122) and t1.vchcode=tran1.vchcode  and t1.trantype=0  ) as salesamt,"
            strsql = strsql & "(select name from master1 where code =(select top 1 t1.mastercode1 from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran1.vchcode and t1.trantype=0  )) as taxaccount,"
            strsql = strsql & "(select  sum(t1.v3) from tran2 as t1 where t1.mastercode1 in (select code from master1 where parentgrp =118) and t1.vchcode=tran1.vchcode  and t1.trantype=0  ) as taxamount,"

            strsql = strsql & "(select name from master1 where code in (tran1.v3)) as SalePurType ,"
            strsql = strsql & "(select t10 from master1 where code in (tran1.v1)) as GstNo,"
            strsql = strsql & "(select t18 from master1 where code in (tran1.v1)) as MobileNo,"
            ' The four sums come from the voucher's gstsummary rows. A voucher without such rows
            ' gets NULL in each, which the row builders skip: the cell stays blank and its footer
            ' stays unchanged.
            strsql = strsql & "(select sum(taxamt) from gstsummary where vchcode=tran1.vchcode) as TotalTaxableAmt  ,"
            strsql = strsql & "(select sum(igstamt) from gstsummary where vchcode=tran1.vchcode) as TotalIgstAmt ,"
            strsql = strsql & "(select sum(cgstamt) from gstsummary where vchcode=tran1.vchcode) as TotalCgstAmt ,"
            strsql = strsql & "(select  sum(sgstamt) from gstsummary where vchcode=tran1.vchcode) as TotalSgstAmt ,"
            strsql = strsql & "(select sum(t.v3) from tran2 as t  where t.trantype=2 and t.vchcode=tran1.vchcode) as OtherAmt5 "
            strsql = strsql & "   from tran1 where vchtype=2   "

            ' Cancelled vouchers are excluded only when ReportFilters(17) is exactly N. Any other
            ' value keeps them, and they then appear as Cancelled rows below.
            If ReportFilters.Item(17) = "N" Then
                strsql = strsql & " and Cancelled = 0 "
            End If

            ' Only the exact text --All Series-- skips the series filter. Any other value is
            ' turned into a series code by MasterSeriesName2Code and compared with seriescode.
            If ReportFilters.Item(5) = "--All Series--" Then
                strsql = strsql & ""
            Else
                ' The code returned by MasterSeriesName2Code is placed into the SQL text as it is
                ' returned.
                strsql = strsql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(5), 2) & "  "
            End If
            ' The v1 condition depends on the account mode, and every known mode then adds the
            ' same v3 condition when ReportFilters(3) is ONE. A mode value outside the five
            ' handled here adds neither a v1 nor a v3 condition.
            If ReportFilters.Item(0) = "ONE" Then
                ' ONE mode converts the account name in ReportFilters(2) to a code with
                ' MasterName2Code and keeps only vouchers whose v1 matches it.
                strsql = strsql & " and v1 in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
                If ReportFilters.Item(3) = "ONE" Then
                    strsql = strsql & " and v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "ALL" Then
                If ReportFilters.Item(3) = "ONE" Then
                    strsql = strsql & " and v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' GROUP mode appends -1 after the text in ReportFilters(2). A value that
                ' replaceQuote returns as 12,15, therefore gives v1 in (12,15,-1), and an empty
                ' value gives v1 in (-1).
                strsql = strsql & " and v1 in (" & replaceQuote(ReportFilters.Item(2), False) & "-1)"
                If ReportFilters.Item(3) = "ONE" Then
                    strsql = strsql & " and v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' SELECTED mode takes its code list from ReportState.TempSelectedAccount rather
                ' than from ReportFilters, so that shared field must hold the list when this runs.
                strsql = strsql & " and v1 in (" & ReportState.TempSelectedAccount & ")"
                If ReportFilters.Item(3) = "ONE" Then
                    strsql = strsql & " and v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ")"
                End If
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                ' CATEGORY mode keeps vouchers whose v1 is listed in mastercategory under the
                ' category code that MasterName2Code returns for the name in ReportFilters(2).
                strsql = strsql & " and v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
                If ReportFilters.Item(3) = "ONE" Then
                    strsql = strsql & " and v3 in (" & MasterData.MasterName2Code(ReportFilters.Item(4), 14, 0) & ")"
                End If
            End If
            ' Both ends of the date range are inclusive. The literals come from
            ' SqlFormatter.FormatDateLiteral applied to ReportFilters(6) and (7) after CDate.
            strsql = strsql & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(6)), 0, False) & " " & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(7)), 0, False) & "  "
            ' Sorting by date, voucher number and vchcode keeps each voucher's rows together and
            ' in date order. The item, Cancelled and green rows added per voucher below rely on
            ' this to appear in sequence.
            strsql = strsql & " ) as m order by dated,vchno,vchcode"

            Dim rsSale As New ADODB.Recordset
            rsSale = QueryExecutor.RunSqlQueryReturn(strsql, 1)
            ' ProgressCounter is declared outside this method. It starts at 1 and is read before
            ' it is incremented, so record n of N shows n/N*100: the 3rd of 12 shows 25, and the
            ' last shows 100.
            ProgressCounter = 1
            ' An empty result skips the loop. The list then keeps only its columns, and the
            ' finishing steps at the end still run.
            If rsSale.RecordCount > 0 Then
                Do While Not rsSale.EOF
                    ' Checked at the start of each voucher. Leaving here closes the recordset but
                    ' skips the finishing steps at the end, so the progress bar is not hidden and
                    ' the flags are not reset by this path.
                    If ReportState.reportAbort = True Then rsSale.Close() : Exit Sub
                    PrgressBar.Value = (ProgressCounter / rsSale.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    ' The buffer is blanked for each voucher so that values from the previous row
                    ' do not show in cells this voucher leaves empty, such as a NULL GST number or
                    ' blank optional slots.
                    tmpArr(0) = ""
                    tmpArr(1) = ""
                    tmpArr(2) = ""
                    tmpArr(3) = ""
                    tmpArr(4) = ""
                    tmpArr(5) = ""
                    tmpArr(6) = ""
                    tmpArr(7) = ""
                    tmpArr(8) = ""
                    tmpArr(9) = ""
                    tmpArr(10) = ""
                    tmpArr(11) = ""
                    tmpArr(12) = ""
                    tmpArr(13) = ""
                    tmpArr(14) = ""
                    tmpArr(15) = ""
                    tmpArr(16) = ""
                    tmpArr(17) = ""
                    tmpArr(18) = ""
                    tmpArr(19) = ""
                    tmpArr(20) = ""
                    tmpArr(21) = ""
                    tmpArr(22) = ""

                    ' Item mode issues a second query for each voucher, so a report of N vouchers
                    ' runs N further queries.
                    If ReportFilters.Item(12) = "Y" Then
                        'Show all item detail on material center basis.
                        Dim strqy As String = " "
                        strqy = strqy & "select vchcode,(select Name from master1 where code =tran2.mastercode2) as MaterialCentre "
                        strqy = strqy & ",(select name from master1 where code=tran2.mastercode1) as ItemName "
                        strqy = strqy & ",v145   as qty,v43 as price "
                        ' Only tran2 lines of this voucher with vchtype 2, trantype 1 and a
                        ' mastercode2 above zero count as item lines. Their v145 is shown as
                        ' quantity and v43 as rate.
                        strqy = strqy & " from tran2 where vchtype=2 and mastercode2 > 0 and trantype=1 and vchcode=" & rsSale.Fields("vchcode").Value & " "

                        Dim rsItem As New ADODB.Recordset
                        rsItem = QueryExecutor.RunSqlQueryReturn(strqy, 1)
                        ' Item rows are produced only for vouchers that have at least one item
                        ' line and are not cancelled. A cancelled voucher gets its Cancelled row
                        ' further down, and a non-cancelled voucher without item lines adds no row
                        ' in this mode.
                        If rsItem.RecordCount > 0 And rsSale.Fields("Cancelled").Value = 0 Then
                            Do While Not rsItem.EOF

                                ' Cleared again for every item row, because both item layouts
                                ' leave some cells unwritten and would otherwise repeat the
                                ' previous row's text.
                                tmpArr(0) = ""
                                tmpArr(1) = ""
                                tmpArr(2) = ""
                                tmpArr(3) = ""
                                tmpArr(4) = ""
                                tmpArr(5) = ""
                                tmpArr(6) = ""
                                tmpArr(7) = ""
                                tmpArr(8) = ""
                                tmpArr(9) = ""
                                tmpArr(10) = ""
                                tmpArr(11) = ""
                                tmpArr(12) = ""
                                tmpArr(13) = ""
                                tmpArr(14) = ""
                                tmpArr(15) = ""
                                tmpArr(16) = ""
                                tmpArr(17) = ""
                                tmpArr(18) = ""
                                tmpArr(19) = ""
                                tmpArr(20) = ""
                                tmpArr(21) = ""
                                tmpArr(22) = ""

                                ' When ReportFilters(16) is Y, every item row repeats the full
                                ' voucher columns and voucher amounts. In that case the voucher
                                ' amounts reach the footer once per item: a 1000 bill with three
                                ' items adds 3000 to the Bill Amount total.
                                If ReportFilters.Item(16) = "Y" Then
                                    'repeat for each item of the bill.
                                    Dim paCount As Double = 0
                                    ' Reset for each row so that a NULL tax total on this voucher
                                    ' cannot reuse the value loaded for an earlier voucher.
                                    OtherAmt = 0
                                    ' A NULL here, from any NULL gstsummary sum, leaves OtherAmt
                                    ' at 0, and the Other Amt cell then shows the whole bill
                                    ' amount.
                                    If Not IsDBNull(rsSale.Fields("OtherAmt").Value) Then
                                        OtherAmt = rsSale.Fields("OtherAmt").Value
                                    End If

                                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                        tmpArr(paCount) = tmTrnDtTime(rsSale.Fields("dated").Value)
                                    Else
                                        tmpArr(paCount) = Format(rsSale.Fields("dated").Value, "dd-MM-yyyy")
                                    End If
                                    paCount = paCount + 1
                                    tmpArr(paCount) = Trim(rsSale.Fields("vchno").Value)
                                    paCount = paCount + 1
                                    ' A NULL party name leaves the cell blank, but the slot is
                                    ' still consumed so that later cells stay under their columns.
                                    If Not IsDBNull(rsSale.Fields("AccountName").Value) Then
                                        tmpArr(paCount) = rsSale.Fields("AccountName").Value
                                    End If
                                    paCount = paCount + 1
                                    ' GST and mobile slots are reserved only when their columns
                                    ' exist, mirroring the column setup at the top.
                                    If ReportFilters.Item(9) = "Y" Then
                                        If Not IsDBNull(rsSale.Fields("GstNo").Value) Then
                                            tmpArr(paCount) = rsSale.Fields("GstNo").Value
                                        End If
                                        paCount = paCount + 1
                                    End If
                                    If ReportFilters.Item(10) = "Y" Then
                                        If Not IsDBNull(rsSale.Fields("MobileNo").Value) Then
                                            tmpArr(paCount) = rsSale.Fields("MobileNo").Value
                                        End If
                                        paCount = paCount + 1
                                    End If
                                    ' The Purchase Type cell shows the master1 name of the
                                    ' voucher's v3 code, through the SalePurType column.
                                    tmpArr(paCount) = rsSale.Fields("SalePurType").Value
                                    paCount = paCount + 1
                                    tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("GrandTotal").Value, 2)
                                    ' Every numeric column is totalled the same way. An empty
                                    ' footer slot is first set to 0. The stored text is then added
                                    ' to the new value (Option Strict Off converts it to a
                                    ' number), and the sum is formatted back with FormatAmount. A
                                    ' slot holding 100 plus a bill of 50 becomes FormatAmount(150,
                                    ' 2).
                                    If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                    Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("GrandTotal").Value), 2)
                                    paCount = paCount + 1

                                    ' Item name and material centre come from the item recordset;
                                    ' every cell before them comes from the voucher recordset.
                                    tmpArr(paCount) = rsItem.Fields("ItemName").Value
                                    paCount = paCount + 1
                                    tmpArr(paCount) = rsItem.Fields("MaterialCentre").Value
                                    paCount = paCount + 1
                                    ' Negative quantities are shown and totalled as their absolute
                                    ' value, so -5 is shown as 5 and adds 5 to the Qty footer.
                                    If rsItem.Fields("qty").Value < 0 Then
                                        tmpArr(paCount) = NumberToWords.FormatAmount(rsItem.Fields("qty").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                        Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsItem.Fields("qty").Value * -1), 2)
                                        paCount = paCount + 1
                                    Else
                                        tmpArr(paCount) = NumberToWords.FormatAmount(rsItem.Fields("qty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                        Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsItem.Fields("qty").Value), 2)
                                        paCount = paCount + 1
                                    End If
                                    ' The rate is also added to its footer slot, so the Rate total
                                    ' is the plain sum of the rates of all item rows.
                                    tmpArr(paCount) = NumberToWords.FormatAmount(rsItem.Fields("price").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                    Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsItem.Fields("price").Value), 2)
                                    paCount = paCount + 1


                                    If ReportFilters.Item(11) = "Y" Then
                                        Dim OtherAmt5 As Double = 0
                                        If Not IsDBNull(rsSale.Fields("TotalTaxableAmt").Value) Then
                                            tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("TotalTaxableAmt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                            Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("TotalTaxableAmt").Value), 2)
                                        End If
                                        paCount = paCount + 1
                                        If Not IsDBNull(rsSale.Fields("TotalIgstAmt").Value) Then
                                            tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("TotalIgstAmt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                            Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("TotalIgstAmt").Value), 2)
                                        End If
                                        paCount = paCount + 1
                                        If Not IsDBNull(rsSale.Fields("TotalCgstAmt").Value) Then
                                            tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("TotalCgstAmt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                            Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("TotalCgstAmt").Value), 2)
                                        End If
                                        paCount = paCount + 1
                                        If Not IsDBNull(rsSale.Fields("TotalSgstAmt").Value) Then
                                            tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("TotalSgstAmt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                            Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("TotalSgstAmt").Value), 2)
                                        End If
                                        paCount = paCount + 1
                                        ' Other Amt is the bill amount minus the query's tax
                                        ' total. A bill of 1190 with taxable 1000, IGST 0, CGST 90
                                        ' and SGST 90 gives OtherAmt 1180, so 10 is shown. A NULL
                                        ' bill amount leaves it at 0.
                                        If Not IsDBNull(rsSale.Fields("GrandTotal").Value) Then
                                            OtherAmt5 = rsSale.Fields("GrandTotal").Value - OtherAmt
                                        End If
                                        ' Unlike the four tax cells, this cell is always written
                                        ' and always added to its footer, even when the value is
                                        ' 0.
                                        tmpArr(paCount) = NumberToWords.FormatAmount(OtherAmt5, 2)
                                        If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                        Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + OtherAmt5, 2)
                                        paCount = paCount + 1
                                    End If

                                    ' The account breakup always consumes four slots, writing
                                    ' blanks for NULL values, so its cells stay aligned with the
                                    ' four account columns.
                                    If ReportFilters.Item(13) = "Y" Then
                                        If Not IsDBNull(rsSale.Fields("salesaccount").Value) Then
                                            tmpArr(paCount) = rsSale.Fields("salesaccount").Value
                                            paCount = paCount + 1
                                        Else
                                            tmpArr(paCount) = ""
                                            paCount = paCount + 1
                                        End If
                                        If Not IsDBNull(rsSale.Fields("salesamt").Value) Then
                                            ' salesamt and taxamount are shown and totalled with
                                            ' their sign flipped: a stored -1000 is shown as 1000
                                            ' and adds 1000 to the footer.
                                            tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("salesamt").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                            Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("salesamt").Value * -1), 2)
                                            paCount = paCount + 1
                                        Else
                                            tmpArr(paCount) = ""
                                            paCount = paCount + 1
                                        End If
                                        If Not IsDBNull(rsSale.Fields("taxaccount").Value) Then
                                            tmpArr(paCount) = rsSale.Fields("taxaccount").Value
                                            paCount = paCount + 1
                                        Else
                                            tmpArr(paCount) = ""
                                            paCount = paCount + 1
                                        End If
                                        If Not IsDBNull(rsSale.Fields("taxamount").Value) Then
                                            tmpArr(paCount) = NumberToWords.FormatAmount(rsSale.Fields("taxamount").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(paCount))) = 0 Then Throw_Total_Footer(paCount) = 0
                                            Throw_Total_Footer(paCount) = NumberToWords.FormatAmount(Throw_Total_Footer(paCount) + CDbl(rsSale.Fields("taxamount").Value * -1), 2)
                                            paCount = paCount + 1
                                        Else
                                            tmpArr(paCount) = ""
                                            paCount = paCount + 1
                                        End If
                                    End If

                                    ' Each voucher-derived row carries vchcode;seriescode; in its
                                    ' Tag, for example 1045;7;.
                                    LI = New ListViewItem(tmpArr)
                                    LI.Tag = rsSale.Fields("Vchcode").Value & ";" & rsSale.Fields("seriescode").Value & ";"
                                    MastList.Items.Add(LI)
                                    ' Each branch advances the item recordset itself, so both
                                    ' branches must call MoveNext for the item loop to end.
                                    rsItem.MoveNext()
                                Else
                                    ' One-row-per-voucher layout. tmp holds the vchcode of the
                                    ' previous item row, so only the first item row of a voucher
                                    ' gets the voucher columns and amounts. Later rows of the same
                                    ' voucher blank those cells and add nothing to their footers.
                                    Dim pACount As Double = 0
                                    ' tmp keeps its value from the last item row written, so a new
                                    ' voucher differs from it on its first item row, provided
                                    ' consecutive vouchers have different vchcode values.
                                    If tmp <> rsItem.Fields("vchcode").Value Then
                                        OtherAmt = 0
                                        If Not IsDBNull(rsSale.Fields("OtherAmt").Value) Then
                                            OtherAmt = rsSale.Fields("OtherAmt").Value
                                        End If
                                        ' On a voucher's first item row, OtherAmt is loaded here
                                        ' and used again further down when this same row writes
                                        ' the tax columns.
                                        If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                            tmpArr(pACount) = tmTrnDtTime(rsSale.Fields("dated").Value)
                                        Else
                                            tmpArr(pACount) = Format(rsSale.Fields("dated").Value, "dd-MM-yyyy")
                                        End If
                                        pACount = pACount + 1
                                        tmpArr(pACount) = Trim(rsSale.Fields("vchno").Value)
                                        pACount = pACount + 1
                                        If Not IsDBNull(rsSale.Fields("AccountName").Value) Then
                                            tmpArr(pACount) = rsSale.Fields("AccountName").Value
                                        End If
                                        pACount = pACount + 1

                                        If ReportFilters.Item(9) = "Y" Then
                                            If Not IsDBNull(rsSale.Fields("GstNo").Value) Then
                                                tmpArr(pACount) = rsSale.Fields("GstNo").Value
                                            End If
                                            pACount = pACount + 1
                                        End If
                                        If ReportFilters.Item(10) = "Y" Then
                                            If Not IsDBNull(rsSale.Fields("MobileNo").Value) Then
                                                tmpArr(pACount) = rsSale.Fields("MobileNo").Value
                                            End If
                                            pACount = pACount + 1
                                        End If
                                        tmpArr(pACount) = rsSale.Fields("SalePurType").Value
                                        pACount = pACount + 1
                                        tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("GrandTotal").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                        Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("GrandTotal").Value), 2)
                                        pACount = pACount + 1
                                    Else
                                        ' The blanks must cover exactly the slots the first-row
                                        ' branch fills, including the optional GST and mobile
                                        ' slots, so that the item cells that follow land under the
                                        ' right columns.
                                        tmpArr(pACount) = ""
                                        pACount = pACount + 1
                                        tmpArr(pACount) = ""
                                        pACount = pACount + 1
                                        tmpArr(pACount) = ""
                                        pACount = pACount + 1
                                        If ReportFilters.Item(9) = "Y" Then
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                        End If
                                        If ReportFilters.Item(10) = "Y" Then
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                        End If
                                        tmpArr(pACount) = ""
                                        pACount = pACount + 1
                                        tmpArr(pACount) = ""
                                        pACount = pACount + 1

                                    End If
                                    tmpArr(pACount) = rsItem.Fields("ItemName").Value
                                    pACount = pACount + 1
                                    tmpArr(pACount) = rsItem.Fields("MaterialCentre").Value
                                    pACount = pACount + 1
                                    ' Same sign rule as in the repeat layout: negative quantities
                                    ' are shown and totalled as positive.
                                    If rsItem.Fields("qty").Value < 0 Then
                                        tmpArr(pACount) = NumberToWords.FormatAmount(rsItem.Fields("qty").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                        Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsItem.Fields("qty").Value * -1), 2)
                                        pACount = pACount + 1
                                    Else
                                        tmpArr(pACount) = NumberToWords.FormatAmount(rsItem.Fields("qty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                        Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsItem.Fields("qty").Value), 2)
                                        pACount = pACount + 1
                                    End If
                                    ' The rate cell and its footer are written on every item row,
                                    ' including rows that follow the voucher's first one.
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsItem.Fields("price").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsItem.Fields("price").Value), 2)


                                    pACount = pACount + 1
                                    ' Same test as above, repeated after the item cells.
                                    ' Voucher-level tax and account amounts are written and
                                    ' totalled only on the voucher's first item row.
                                    If tmp <> rsItem.Fields("vchcode").Value Then
                                        If ReportFilters.Item(11) = "Y" Then
                                            If Not IsDBNull(rsSale.Fields("TotalTaxableAmt").Value) Then
                                                tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalTaxableAmt").Value, 2)
                                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalTaxableAmt").Value), 2)
                                            End If
                                            pACount = pACount + 1
                                            If Not IsDBNull(rsSale.Fields("TotalIgstAmt").Value) Then
                                                tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalIgstAmt").Value, 2)
                                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalIgstAmt").Value), 2)
                                            End If
                                            pACount = pACount + 1
                                            If Not IsDBNull(rsSale.Fields("TotalCgstAmt").Value) Then
                                                tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalCgstAmt").Value, 2)
                                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalCgstAmt").Value), 2)
                                            End If
                                            pACount = pACount + 1
                                            If Not IsDBNull(rsSale.Fields("TotalSgstAmt").Value) Then
                                                tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalSgstAmt").Value, 2)
                                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalSgstAmt").Value), 2)
                                            End If
                                            pACount = pACount + 1
                                            Dim OtherAmt5 As Double = 0
                                            If Not IsDBNull(rsSale.Fields("GrandTotal").Value) Then
                                                OtherAmt5 = rsSale.Fields("GrandTotal").Value - OtherAmt
                                            End If
                                            tmpArr(pACount) = NumberToWords.FormatAmount(OtherAmt5, 2)
                                            If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                            Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + OtherAmt5, 2)
                                            pACount = pACount + 1
                                        End If
                                        If ReportFilters.Item(13) = "Y" Then
                                            If Not IsDBNull(rsSale.Fields("salesaccount").Value) Then
                                                tmpArr(pACount) = rsSale.Fields("salesaccount").Value
                                                pACount = pACount + 1
                                            Else
                                                tmpArr(pACount) = ""
                                                pACount = pACount + 1
                                            End If
                                            If Not IsDBNull(rsSale.Fields("salesamt").Value) Then
                                                tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("salesamt").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("salesamt").Value * -1), 2)
                                                pACount = pACount + 1
                                            Else
                                                tmpArr(pACount) = ""
                                                pACount = pACount + 1
                                            End If
                                            If Not IsDBNull(rsSale.Fields("taxaccount").Value) Then
                                                tmpArr(pACount) = rsSale.Fields("taxaccount").Value
                                                pACount = pACount + 1
                                            Else
                                                tmpArr(pACount) = ""
                                                pACount = pACount + 1
                                            End If
                                            If Not IsDBNull(rsSale.Fields("taxamount").Value) Then
                                                tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("taxamount").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("taxamount").Value * -1), 2)
                                                pACount = pACount + 1
                                            Else
                                                tmpArr(pACount) = ""
                                                pACount = pACount + 1
                                            End If
                                        End If
                                    Else
                                        ' These blanks match the five tax and four account columns
                                        ' when they exist. Slots after the last column need no
                                        ' padding because the buffer was cleared for this row.
                                        If ReportFilters.Item(11) = "Y" Then
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                        End If
                                        If ReportFilters.Item(13) = "Y" Then
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                            tmpArr(pACount) = ""
                                            pACount = pACount + 1
                                        End If
                                    End If

                                    ' Updated after the row is built, so the next item row
                                    ' compares against this voucher. tmp is never reset between
                                    ' vouchers.
                                    tmp = rsItem.Fields("vchcode").Value
                                    LI = New ListViewItem(tmpArr)
                                    LI.Tag = rsSale.Fields("Vchcode").Value & ";" & rsSale.Fields("seriescode").Value & ";"
                                    MastList.Items.Add(LI)
                                    rsItem.MoveNext()
                                End If
                            Loop
                        End If
                        ' Closed whether or not it returned rows; a new item recordset is opened
                        ' for each voucher.
                        rsItem.Close()
                    Else

                        'otherwise show bill amount only in bill amount column.
                        Dim pACount As Double = 0
                        ' A cancelled voucher fills only the date, the voucher number and the word
                        ' Cancelled in the Party Name column. None of its amounts are shown or
                        ' added to any footer.
                        If rsSale.Fields("Cancelled").Value <> 0 Then
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                tmpArr(0) = tmTrnDtTime(rsSale.Fields("dated").Value)
                            Else
                                tmpArr(0) = Format(rsSale.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            tmpArr(1) = Trim(rsSale.Fields("vchno").Value)
                            tmpArr(2) = "Cancelled"

                        Else
                            ' Non-cancelled vouchers fill the same slots in the same order as the
                            ' item layouts, without the four item columns.
                            OtherAmt = 0
                            If Not IsDBNull(rsSale.Fields("OtherAmt").Value) Then
                                OtherAmt = rsSale.Fields("OtherAmt").Value
                            End If
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                tmpArr(pACount) = tmTrnDtTime(rsSale.Fields("dated").Value)
                            Else
                                tmpArr(pACount) = Format(rsSale.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            pACount = pACount + 1
                            ' In this layout a NULL voucher number leaves its cell blank instead
                            ' of being passed to Trim.
                            If Not IsDBNull(rsSale.Fields("vchno").Value) Then
                                tmpArr(pACount) = Trim(rsSale.Fields("vchno").Value)
                            End If
                            pACount = pACount + 1
                            If Not IsDBNull(rsSale.Fields("AccountName").Value) Then
                                tmpArr(pACount) = rsSale.Fields("AccountName").Value
                            End If
                            pACount = pACount + 1
                            If ReportFilters.Item(9) = "Y" Then
                                If Not IsDBNull(rsSale.Fields("GstNo").Value) Then
                                    tmpArr(pACount) = rsSale.Fields("GstNo").Value
                                End If
                                pACount = pACount + 1
                            End If
                            If ReportFilters.Item(10) = "Y" Then
                                If Not IsDBNull(rsSale.Fields("MobileNo").Value) Then
                                    tmpArr(pACount) = rsSale.Fields("MobileNo").Value
                                End If
                                pACount = pACount + 1
                            End If
                            tmpArr(pACount) = rsSale.Fields("SalePurType").Value
                            pACount = pACount + 1
                            tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("GrandTotal").Value, 2)
                            If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                            Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("GrandTotal").Value), 2)
                            pACount = pACount + 1
                            ' Each tax cell is skipped when its sum is NULL, but its slot is still
                            ' consumed, so Other Amt always lands in the fifth tax column.
                            If ReportFilters.Item(11) = "Y" Then
                                If Not IsDBNull(rsSale.Fields("TotalTaxableAmt").Value) Then
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalTaxableAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalTaxableAmt").Value), 2)
                                End If
                                pACount = pACount + 1
                                If Not IsDBNull(rsSale.Fields("TotalIgstAmt").Value) Then
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalIgstAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalIgstAmt").Value), 2)
                                End If
                                pACount = pACount + 1
                                If Not IsDBNull(rsSale.Fields("TotalCgstAmt").Value) Then
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalCgstAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalCgstAmt").Value), 2)
                                End If
                                pACount = pACount + 1
                                If Not IsDBNull(rsSale.Fields("TotalSgstAmt").Value) Then
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("TotalSgstAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("TotalSgstAmt").Value), 2)
                                End If
                                pACount = pACount + 1
                                ' Same derivation as in the item rows: bill amount minus the
                                ' query's OtherAmt, or the full bill when OtherAmt was NULL.
                                Dim OtherAmt6 As Double = 0
                                If Not IsDBNull(rsSale.Fields("GrandTotal").Value) Then
                                    OtherAmt6 = rsSale.Fields("GrandTotal").Value - OtherAmt
                                End If
                                tmpArr(pACount) = NumberToWords.FormatAmount(OtherAmt6, 2)
                                If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + OtherAmt6, 2)
                                pACount = pACount + 1
                            End If

                            ' Filled from the same four query columns and with the same sign flip
                            ' as in the item layouts, so all three layouts keep the account
                            ' columns consistent.
                            If ReportFilters.Item(13) = "Y" Then
                                If Not IsDBNull(rsSale.Fields("salesaccount").Value) Then
                                    tmpArr(pACount) = rsSale.Fields("salesaccount").Value
                                    pACount = pACount + 1
                                Else
                                    tmpArr(pACount) = ""
                                    pACount = pACount + 1
                                End If
                                If Not IsDBNull(rsSale.Fields("salesamt").Value) Then
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("salesamt").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("salesamt").Value * -1), 2)
                                    pACount = pACount + 1
                                Else
                                    tmpArr(pACount) = ""
                                    pACount = pACount + 1
                                End If
                                If Not IsDBNull(rsSale.Fields("taxaccount").Value) Then
                                    tmpArr(pACount) = rsSale.Fields("taxaccount").Value
                                    pACount = pACount + 1
                                Else
                                    tmpArr(pACount) = ""
                                    pACount = pACount + 1
                                End If
                                If Not IsDBNull(rsSale.Fields("taxamount").Value) Then
                                    tmpArr(pACount) = NumberToWords.FormatAmount(rsSale.Fields("taxamount").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(pACount))) = 0 Then Throw_Total_Footer(pACount) = 0
                                    Throw_Total_Footer(pACount) = NumberToWords.FormatAmount(Throw_Total_Footer(pACount) + CDbl(rsSale.Fields("taxamount").Value * -1), 2)
                                    pACount = pACount + 1
                                Else
                                    tmpArr(pACount) = ""
                                    pACount = pACount + 1
                                End If
                            End If
                        End If

                        ' The Tag is set for cancelled and normal rows alike, so both can be
                        ' traced back to their voucher and series.
                        LI = New ListViewItem(tmpArr)
                        LI.Tag = rsSale.Fields("Vchcode").Value & ";" & rsSale.Fields("seriescode").Value & ";"

                        ' Cancelled is tested as zero or non-zero, so any non-zero value is drawn
                        ' in Chocolate as a cancelled voucher.
                        If rsSale.Fields("Cancelled").Value = 0 Then
                            LI.ForeColor = Color.Black
                        Else
                            LI.ForeColor = Color.Chocolate
                        End If
                        MastList.Items.Add(LI)
                    End If

                    ' In item mode, a cancelled voucher produced no item rows above, so its single
                    ' Cancelled row is added here instead. The buffer still holds only the blanks
                    ' set at the start of this voucher, plus the three cells written below.
                    If ReportFilters.Item(12) = "Y" Then
                        If rsSale.Fields("Cancelled").Value <> 0 Then
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                tmpArr(0) = tmTrnDtTime(rsSale.Fields("dated").Value)
                            Else
                                tmpArr(0) = Format(rsSale.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            tmpArr(1) = Trim(rsSale.Fields("vchno").Value)
                            tmpArr(2) = "Cancelled"
                            LI = New ListViewItem(tmpArr)
                            LI.Tag = rsSale.Fields("Vchcode").Value & ";" & rsSale.Fields("seriescode").Value & ";"
                            LI.ForeColor = Color.Chocolate
                            MastList.Items.Add(LI)
                        End If
                    End If
                    ' When ReportFilters(14) is Y, one green row is added after the voucher's own
                    ' rows. Its Party Name cell lists the text for the voucher's optional field
                    ' values read from vchotherinfo.
                    If ReportFilters.Item(14) = "Y" Then
                        Dim rsOthrInfoBK As New ADODB.Recordset
                        ' noofop is v14 of the voucher's series in master1. It sets how many op
                        ' columns (op1, op2, ...) are read from each vchotherinfo row of the
                        ' voucher.
                        Dim strsqlOthrInfoBK As String = "select * ,(select v14 from master1 as m where m.code=" & rsSale.Fields("seriescode").Value & ") as noofop from vchotherinfo as m where m.vchcode=" & rsSale.Fields("vchcode").Value & ""
                        rsOthrInfoBK = QueryExecutor.RunSqlQueryReturn(strsqlOthrInfoBK, 1)
                        ' Str1 is declared once per voucher and starts empty, so a voucher with no
                        ' usable option values produces an empty cell.
                        Dim i As Integer = 0, j As Integer = 0 : Dim Str1 As String = ""
                        If rsOthrInfoBK.RecordCount > 0 Then
                            Do While Not rsOthrInfoBK.EOF

                                tmpArr(0) = ""
                                tmpArr(1) = ""
                                tmpArr(2) = ""
                                tmpArr(3) = ""
                                tmpArr(4) = ""
                                tmpArr(5) = ""
                                tmpArr(6) = ""
                                tmpArr(7) = ""
                                tmpArr(8) = ""
                                tmpArr(9) = ""
                                tmpArr(10) = ""
                                tmpArr(11) = ""
                                tmpArr(12) = ""
                                tmpArr(13) = ""
                                tmpArr(14) = ""
                                tmpArr(15) = ""
                                tmpArr(16) = ""
                                tmpArr(17) = ""
                                tmpArr(18) = ""
                                tmpArr(19) = ""
                                tmpArr(20) = ""
                                tmpArr(21) = ""
                                tmpArr(22) = ""

                                ' With noofop 2, Str1 becomes the text for op1, then " , ", then
                                ' the text for op2. When noofop is 0 the For loop does not run and
                                ' Str1 keeps its earlier text. With several vchotherinfo rows,
                                ' each row restarts Str1 at i = 1, so only the last row's text is
                                ' kept.
                                j = rsOthrInfoBK.Fields("noofop").Value
                                For i = 1 To j Step 1
                                    If i = 1 Then
                                        ' Field names are built from the index: i = 1 reads op1,
                                        ' and i = 3 reads op3. Each code is turned into text by
                                        ' MasterOptFldCode2Name.
                                        Str1 = MasterData.MasterOptFldCode2Name(rsOthrInfoBK.Fields("op" & i & "").Value)
                                    Else
                                        Str1 = Str1 & " , " & MasterData.MasterOptFldCode2Name(rsOthrInfoBK.Fields("op" & i & "").Value)
                                    End If
                                Next
                                rsOthrInfoBK.MoveNext()
                            Loop
                            ' Only one green row is added per voucher, after all its vchotherinfo
                            ' rows are read. Unlike the voucher rows, it gets no Tag.
                            tmpArr(2) = Str1
                            LI = New ListViewItem(tmpArr)
                            LI.ForeColor = Color.Green
                            MastList.Items.Add(LI)
                        End If
                        ' Closed on every path through this block, including when the voucher has
                        ' no vchotherinfo row.
                        rsOthrInfoBK.Close()
                    End If
                    ' The recordset moves to the next voucher only after this voucher's rows, its
                    ' Cancelled row and its green row have been added, so those rows stay grouped
                    ' under it.
                    rsSale.MoveNext()
                Loop
            End If
            rsSale.Close()
            ' Normal completion sets both ReportState flags to True, hides the progress bar and
            ' processes pending UI messages so that the finished list is painted. The early branch
            ' at the top ends with the same four steps.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

End Class
