' Builds an item-wise sales register in a ListView, with one row per voucher, ordered by date and
' voucher number. The method reads its choices from positional entries of ReportFilters and writes
' the caption labels. It then builds one SQL statement for the chosen report kind (sales, sales
' returns, both, or net), runs it through the shared query executor and walks the recordset to add
' rows. Running column totals accumulate in Throw_Total_Footer, and AppGlobals.reportAbort lets
' the row loop stop early. SqlText quotes every name that is placed inside an SQL string literal.
Imports BKG

Partial Public Class MixReport


    ''' <summary>
    ''' Index map of ReportFilters as the code reads it: 0 item, 1 account mode, 2 account group, 3
    ''' account or category name, 4 MC mode, 5 MC group, 6 MC name, 7 range mode, 8/10 and 9/11
    ''' range bounds, 13 unit mode, 14 price and amount columns, 15 GST column, 16 taxable basis, 17
    ''' report kind. ReportReload works as a toggle. When it is already True and RefreshReport is
    ''' checked, the list is left unrebuilt and only the closing flags are set.
    ''' </summary>
    Sub loadItem_Transaction_Date_VchNo_Wise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comparing Comp_CompanyDateType with this constant decides, everywhere below, whether
        ' dates go through ShortDateIndianFormat or a fixed dd-MM-yyyy pattern.
        Const DateTypeShortDate As String = CompanyDateTypeAD
        ' The shared executor runs the built SQL, and the master service turns a category name
        ' into its code for the CATEGORY account filter.
        Dim D2 As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim M_Master As GALRAZO.MasterService = AppGlobals.MasterData
        Dim Sn As Long
        'Item Transaction 

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting the by-reference flag here tells the caller that a build happened. The next
            ' call with RefreshReport checked then takes the skip branch above.
            ReportReload = True

            LableHading.Text = "Item Transaction Sale"
            Dim TempSelectedAccount As String = ""
            ' The account group's child list is worked out once, before the report-kind branches,
            ' and every GROUP account filter below reuses it.
            If ReportFilters(1) = "GROUP" Then TempSelectedAccount = MasterGroupChildString(ReportFilters(2), False)
            ' Items and columns are both cleared because the column set depends on filters 14 and
            ' 15 and can change between calls.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ReportHeaderLoad_ThreeColumn(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim rsTran As New ADODB.Recordset
            ' The first five columns are always present, so qty always sits at index 4, which is
            ' also the Throw_Total_Footer slot used for the qty total.
            MastList.Columns.Add("Dated", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 510, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 150, HorizontalAlignment.Right)

            ' Optional columns follow in a fixed order: Price at 5 and Amount at 6 when filter 14
            ' is "Y", then GST. GST therefore lands at index 7 with both options on, or at 5 when
            ' only filter 15 is set.
            If ReportFilters(14) = "Y" Then
                MastList.Columns.Add("Price", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 140, HorizontalAlignment.Right)
            End If
            If ReportFilters(15) = "Y" Then
                MastList.Columns.Add("GST Amt.", 140, HorizontalAlignment.Right)
            End If


            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' The widths are saved under this report key only after all columns for this run have
            ' been added.
            ReportViewCols_Save("DateVchItemTrans", MastList)
            ' Holds 13 strings, one per possible sub-item. The whole array becomes the row, and
            ' entries past the last added column are not displayed.
            Dim ItemInfo(12) As String

            Dim DiscountAmount As Double = 0
            Dim PackingAmount As Double = 0
            Dim ExciseAmount As Double = 0


            ReportHeaderLoad_ThreeColumn(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim Lvi As ListViewItem
            Dim ClosingQty, ClosingValue As Double
            Dim OutwardQty, InwardQty, OutwardAmount, InwardAmount As Double
            Dim Amount, TaxableAmount As Double
            Dim OutwardTaxableAmount, InwardTaxableAmount As Double
            Dim ClosingDiscount As Double

            Dim Qry As String
            Dim z As Object = 0

            ' Header captions come straight from the filter values, so they show the names exactly
            ' as the user picked them, whatever the matching rules in the SQL.
            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            ' Any account mode outside these five leaves Lbl_Header4 with its previous text. The
            ' same holds for MC modes outside the four handled below.
            If ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Account Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "Account : All Accounts "
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header4.Text = "Account : Selected "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Account Category : " & ReportFilters(3)
            End If

            If ReportFilters(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
            ElseIf ReportFilters(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            ElseIf ReportFilters(4) = "SELECTED" Then
                Lbl_Header3.Text = "MC : Selected "
            End If


            ' Date-Wise reads its range from filters 9 and 11. The other mode shows filters 8 and
            ' 10 as they are.
            If ReportFilters(7) = "Date-Wise" Then
                ' In Date-Wise mode the stored bounds must convert with CDate, or the header
                ' cannot be built.
                If AppGlobals.Comp_CompanyDateType = DateTypeShortDate Then
                    Lbl_Header5.Text = "Date From : " & ShortDateIndianFormat(CDate(ReportFilters(9))) & " To : " & ShortDateIndianFormat(CDate(ReportFilters(11)))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy")
                End If
            Else
                If AppGlobals.Comp_CompanyDateType = DateTypeShortDate Then
                    Lbl_Header5.Text = "Vch No. From : " & CStr(ReportFilters(8)) & " To : " & CStr(ReportFilters(10))
                Else
                    Lbl_Header5.Text = "Vch No. From : " & CStr(ReportFilters(8)) & " To : " & CStr(ReportFilters(10))
                End If
            End If


            ' The four report kinds share one query shape and differ in the vchtype restriction
            ' and in how the row loop turns amounts into columns. An unrecognised value adds no
            ' rows.
            If ReportFilters(17) = "Sales Only" Then

                ' amt and taxable are per-voucher sums. Filter 16 later chooses which one feeds
                ' the Price and Amount columns.
                Qry = "select vchtype,seriescode,vchno,vchcode,dated,sum(v151) as amt,sum(v3) as taxable"
                ' The unit mode picks which quantity column is summed and how the unit name is
                ' found: Main reads it from tran2.v4 directly, Sub through the item's v8, and any
                ' other value through the item's v4. The summed quantity is negated in all three
                ' cases.
                If ReportFilters(13) = "Main" Then
                    Qry = Qry & " ,sum(v145 * -1) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
                ElseIf ReportFilters(13) = "Sub" Then
                    Qry = Qry & " ,sum(v147 * -1) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
                Else
                    Qry = Qry & " ,sum(v146 * -1) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
                End If

                ' Each tax column is a correlated subquery that totals GSTSummary for the same
                ' voucher and the chosen item. A voucher with no matching rows yields NULL, which
                ' the row loop reads as zero.
                Qry = Qry & "   , (select sum(igstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as igst,"


                Qry = Qry & "    (select sum(cgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as cgst,"

                Qry = Qry & "    (select sum(sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as sgst,"

                ' The party is the master whose code appears in tran1.v1 for the same voucher.
                Qry = Qry & " (select name from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as partyname  "
                ' The Sales Only branch keeps vchtype 9 only. The return branch uses 3, and the
                ' combined and net branches take both.
                Qry = Qry & " from tran2 where vchtype = 9"
                Qry = Qry & " and trantype=1  "
                ' The item is matched by name or alias among masters of type 6, so a value equal
                ' to either field selects it.
                Qry = Qry & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) "
                If ReportFilters(1) = "ONE" Then
                    ' In ONE mode the account is matched by name or alias among type-2 masters,
                    ' and the voucher must also be of type 9 or 3 in tran1.
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlText(ReportFilters(3)) & "' or alias='" & SqlText(ReportFilters(3)) & "')) and vchtype in(9,3)  )  "
                ElseIf ReportFilters(1) = "GROUP" Then
                    ' The "-1" placed after the child string completes the IN list and gives it at
                    ' least one value even when the group has no children.
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & TempSelectedAccount & " -1 ) )) "
                ElseIf ReportFilters(1) = "SELECTED" Then
                    ' SELECTED mode inserts the shared selection string as it is, so it must
                    ' already be a valid comma-separated code list.
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
                ElseIf ReportFilters(1) = "CATEGORY" Then
                    ' CATEGORY mode keeps vouchers whose tran1.v1 is a member of the category with
                    ' the code looked up from the name in filter 3.
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & M_Master.MasterName2Code(ReportFilters(3), 101, 0) & ")) "
                End If

                ' MC filters apply to tran2.mastercode2 against type-11 masters. ALL adds nothing,
                ' so every MC passes.
                If ReportFilters(4) = "ONE" Then
                    Qry = Qry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlText(ReportFilters(6)) & "' or alias='" & SqlText(ReportFilters(6)) & "') ) "
                ElseIf ReportFilters(4) = "GROUP" Then
                    ' As with account groups, "-1" follows the child string so the IN list is
                    ' never empty.
                    Qry = Qry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroupChildString(ReportFilters(5)) & "-1 )) "
                ElseIf ReportFilters(4) = "ALL" Then
                    'ALL 
                    Qry = Qry & ""
                ElseIf ReportFilters(4) = "SELECTED" Then
                    Qry = Qry & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                End If


                ' Every column the correlated subqueries use from tran2 (vchcode, v4, mastercode1)
                ' is grouped, which lets them appear in the select list. The result is one row per
                ' voucher and unit key for the item.
                Qry = Qry & " group by vchno,vchcode,dated,v4,vchtype,seriescode,mastercode1  "
                Qry = Qry & " order by dated,vchno,vchcode "
                Qry = Qry & "  "
                Qry = Qry & "  "

                ' The recordset replaces the empty one created earlier. The loop below depends on
                ' EOF and RecordCount from it.
                rsTran = D2.RunSqlQueryReturn(Qry, 1)


                Dim tmpPartyName As String = ""

                ' Sn counts rows from 1 only to drive the progress bar.
                Sn = 1

                ' With no matching rows the loop never runs, and only the columns and headers
                ' remain.
                Do While rsTran.EOF = False
                    ' This method does not clear reportAbort, so if the flag is True on entry the
                    ' loop stops before the first row. Setting it elsewhere while DoEvents runs
                    ' stops the build part way.
                    If AppGlobals.reportAbort = True Then Exit Do
                    ' The percentage is taken before Sn advances. With 4 rows the bar shows 25,
                    ' 50, 75 and then 100 on the last row.
                    PrgressBar.Value = (Sn / rsTran.RecordCount) * 100
                    Sn = Sn + 1

                    ' Slots are cleared because the array is reused. Without this, a row with
                    ' fewer optional columns could carry values over from the previous row.
                    ItemInfo(0) = ""
                    ItemInfo(1) = ""
                    ItemInfo(2) = ""
                    ItemInfo(3) = ""
                    ItemInfo(4) = ""
                    ItemInfo(5) = ""
                    ItemInfo(6) = ""
                    ItemInfo(7) = ""
                    ItemInfo(8) = ""
                    ItemInfo(9) = ""

                    ' These accumulators are reset per row. Only the Nett Sale branch reads most
                    ' of them, so each row is computed on its own.
                    ClosingQty = 0
                    ClosingValue = 0
                    OutwardQty = 0
                    InwardQty = 0
                    OutwardAmount = 0
                    InwardAmount = 0
                    Amount = 0
                    TaxableAmount = 0
                    OutwardTaxableAmount = 0
                    InwardTaxableAmount = 0
                    ClosingDiscount = 0
                    DiscountAmount = 0
                    PackingAmount = 0
                    ExciseAmount = 0

                    ' The row date follows the same company setting as the header range.
                    If AppGlobals.Comp_CompanyDateType = DateTypeShortDate Then
                        ItemInfo(0) = ShortDateIndianFormat(CDate(rsTran.Fields("dated").Value))
                    Else
                        ItemInfo(0) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                    End If


                    ItemInfo(1) = rsTran.Fields("partyname").Value
                    ItemInfo(2) = Trim(rsTran.Fields("vchno").Value)
                    ItemInfo(3) = (rsTran.Fields("unit").Value)
                    ' Qty is shown with two decimals as the query returned it, which for this
                    ' branch is the negated sum.
                    ItemInfo(4) = FormatAmount(rsTran.Fields("qty").Value, 2)
                    ' Footer slots start as blank strings, so a blank is first replaced with 0 and
                    ' CDbl can parse it.
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    ' The running total is kept as formatted text and reparsed on each row. For
                    ' example, "12.50" plus a qty of 3 is stored as "15.50".
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rsTran.Fields("qty").Value), 2)
                    ' z is the index of the next optional column. It must move in step with the
                    ' columns added at the top, so that cells and footer totals line up.
                    z = 5
                    ' The Price column is filled before Amount, so Price takes slot z and Amount
                    ' takes the slot after it.
                    If ReportFilters(14) = "Y" Then
                        Dim Tmp As Object
                        ' A zero quantity shows a price of 0.00 instead of dividing. For example,
                        ' amt 1000 over qty 4 gives 250.00.
                        If rsTran.Fields("qty").Value <> 0 Then
                            ' The taxable basis divides the voucher's taxable sum, and otherwise
                            ' amt is used, so the price matches the Amount column chosen just
                            ' below.
                            If ReportFilters(16) = "Y" Then
                                Tmp = rsTran.Fields("taxable").Value / rsTran.Fields("qty").Value
                            Else
                                Tmp = rsTran.Fields("amt").Value / rsTran.Fields("qty").Value
                            End If
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        Else
                            Tmp = 0
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        End If


                        ' Only Amount gets a footer total. The Price slot in Throw_Total_Footer is
                        ' never written here.
                        If ReportFilters(16) = "Y" Then
                            ItemInfo(z) = FormatAmount(rsTran.Fields("taxable").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("taxable").Value), 2)
                        Else
                            ItemInfo(z) = FormatAmount(rsTran.Fields("amt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("amt").Value), 2)
                        End If

                        z += 1

                    End If

                    ' GST takes whatever slot z has reached. Its footer total uses that same
                    ' index, whichever optional columns came before it.
                    If ReportFilters(15) = "Y" Then
                        Dim tmpGst As Object
                        ' Concatenating with "" turns a NULL subquery result into an empty string,
                        ' which Val reads as 0. For example, igst NULL, cgst 45 and sgst 45 give
                        ' 90.
                        tmpGst = Val(rsTran.Fields("igst").Value & "") + Val(rsTran.Fields("cgst").Value & "") + Val(rsTran.Fields("sgst").Value & "")
                        ' The tax total is shown negated, so the 90 above appears as -90.00. The
                        ' footer adds the same negated value.
                        ItemInfo(z) = FormatAmount(tmpGst * -1, 2)

                        If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                        Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(tmpGst * -1), 2)

                        z += 1
                    End If
                    ' Each row gets its own new item built from the current contents of the reused
                    ' array.
                    Lvi = New ListViewItem(ItemInfo)

                    ' The tag packs vchcode, seriescode and vchtype, each followed by a semicolon,
                    ' so the row can be traced back to its voucher.
                    Lvi.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("seriescode").Value & ";" & rsTran.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvi)

                    ' MoveNext must stay the last step. Without it EOF never becomes True and the
                    ' loop repeats the same row.
                    rsTran.MoveNext()
                Loop

            ElseIf ReportFilters(17) = "Sales Return Only" Then

                ' The Sales Return Only branch builds the same statement as the sales branch,
                ' changing only the voucher type it keeps.
                Qry = "select vchtype,seriescode,vchno,vchcode,dated,sum(v151) as amt,sum(v3) as taxable"
                If ReportFilters(13) = "Main" Then
                    Qry = Qry & " ,sum(v145 * -1) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
                ElseIf ReportFilters(13) = "Sub" Then
                    Qry = Qry & " ,sum(v147 * -1) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
                Else
                    Qry = Qry & " ,sum(v146 * -1) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
                End If

                Qry = Qry & "   , (select sum(igstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as igst,"


                Qry = Qry & "    (select sum(cgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as cgst,"

                Qry = Qry & "    (select sum(sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as sgst,"

                Qry = Qry & " (select name from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as partyname  "
                ' Only vchtype 3 vouchers are kept in this branch. The row handling below matches
                ' the sales branch.
                Qry = Qry & " from tran2 where vchtype = 3"
                Qry = Qry & " and trantype=1  "
                Qry = Qry & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) "
                If ReportFilters(1) = "ONE" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlText(ReportFilters(3)) & "' or alias='" & SqlText(ReportFilters(3)) & "')) and vchtype in(9,3)  )  "
                ElseIf ReportFilters(1) = "GROUP" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & TempSelectedAccount & " -1 ) )) "
                ElseIf ReportFilters(1) = "SELECTED" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
                ElseIf ReportFilters(1) = "CATEGORY" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & M_Master.MasterName2Code(ReportFilters(3), 101, 0) & ")) "
                End If

                If ReportFilters(4) = "ONE" Then
                    Qry = Qry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlText(ReportFilters(6)) & "' or alias='" & SqlText(ReportFilters(6)) & "') ) "
                ElseIf ReportFilters(4) = "GROUP" Then
                    Qry = Qry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroupChildString(ReportFilters(5)) & "-1 )) "
                ElseIf ReportFilters(4) = "ALL" Then
                    'ALL 
                    Qry = Qry & ""
                ElseIf ReportFilters(4) = "SELECTED" Then
                    Qry = Qry & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                End If


                Qry = Qry & " group by vchno,vchcode,dated,v4,vchtype,seriescode,mastercode1  "
                Qry = Qry & " order by dated,vchno,vchcode "
                Qry = Qry & "  "
                Qry = Qry & "  "

                rsTran = D2.RunSqlQueryReturn(Qry, 1)


                Dim tmpPartyName As String = ""

                Sn = 1

                ' Rows, columns and footer totals are produced exactly as in the sales branch,
                ' using this branch's recordset.
                Do While rsTran.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Do
                    PrgressBar.Value = (Sn / rsTran.RecordCount) * 100
                    Sn = Sn + 1
                    ItemInfo(0) = ""
                    ItemInfo(1) = ""
                    ItemInfo(2) = ""
                    ItemInfo(3) = ""
                    ItemInfo(4) = ""
                    ItemInfo(5) = ""
                    ItemInfo(6) = ""
                    ItemInfo(7) = ""
                    ItemInfo(8) = ""
                    ItemInfo(9) = ""

                    ClosingQty = 0
                    ClosingValue = 0
                    OutwardQty = 0
                    InwardQty = 0
                    OutwardAmount = 0
                    InwardAmount = 0
                    Amount = 0
                    TaxableAmount = 0
                    OutwardTaxableAmount = 0
                    InwardTaxableAmount = 0
                    ClosingDiscount = 0
                    DiscountAmount = 0
                    PackingAmount = 0
                    ExciseAmount = 0


                    If AppGlobals.Comp_CompanyDateType = DateTypeShortDate Then
                        ItemInfo(0) = ShortDateIndianFormat(CDate(rsTran.Fields("dated").Value))
                    Else
                        ItemInfo(0) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    ItemInfo(1) = rsTran.Fields("partyname").Value
                    ItemInfo(2) = Trim(rsTran.Fields("vchno").Value)
                    ItemInfo(3) = (rsTran.Fields("unit").Value)
                    ItemInfo(4) = FormatAmount(rsTran.Fields("qty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rsTran.Fields("qty").Value), 2)
                    z = 5
                    ' As in the sales branch, price is skipped on zero qty, and Amount uses
                    ' taxable or amt according to filter 16.
                    If ReportFilters(14) = "Y" Then
                        Dim Tmp As Object
                        If rsTran.Fields("qty").Value <> 0 Then
                            If ReportFilters(16) = "Y" Then
                                Tmp = rsTran.Fields("taxable").Value / rsTran.Fields("qty").Value
                            Else
                                Tmp = rsTran.Fields("amt").Value / rsTran.Fields("qty").Value
                            End If
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        Else
                            Tmp = 0
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        End If


                        If ReportFilters(16) = "Y" Then
                            ItemInfo(z) = FormatAmount(rsTran.Fields("taxable").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("taxable").Value), 2)
                        Else
                            ItemInfo(z) = FormatAmount(rsTran.Fields("amt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("amt").Value), 2)
                        End If

                        z += 1

                    End If

                    ' Returns show their tax negated in the same way, with NULL tax parts counted
                    ' as zero.
                    If ReportFilters(15) = "Y" Then
                        Dim tmpGst As Object
                        tmpGst = Val(rsTran.Fields("igst").Value & "") + Val(rsTran.Fields("cgst").Value & "") + Val(rsTran.Fields("sgst").Value & "")
                        ItemInfo(z) = FormatAmount(tmpGst * -1, 2)

                        If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                        Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(tmpGst * -1), 2)

                        z += 1
                    End If
                    Lvi = New ListViewItem(ItemInfo)

                    ' The tag's vchtype here is always 3, so a consumer can tell a return row from
                    ' a sale row.
                    Lvi.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("seriescode").Value & ";" & rsTran.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvi)

                    rsTran.MoveNext()
                Loop

            ElseIf ReportFilters(17) = "Sales And Sales Return" Then

                ' The combined branch builds the same statement again but keeps both voucher types
                ' in a single result.
                Qry = "select vchtype,seriescode,vchno,vchcode,dated,sum(v151) as amt,sum(v3) as taxable"
                If ReportFilters(13) = "Main" Then
                    Qry = Qry & " ,sum(v145 * -1) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
                ElseIf ReportFilters(13) = "Sub" Then
                    Qry = Qry & " ,sum(v147 * -1) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
                Else
                    Qry = Qry & " ,sum(v146 * -1) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
                End If

                Qry = Qry & "   , (select sum(igstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as igst,"


                Qry = Qry & "    (select sum(cgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as cgst,"

                Qry = Qry & "    (select sum(sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as sgst,"

                Qry = Qry & " (select name from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as partyname  "
                ' Sales and returns come back together and sort into one date and voucher order.
                ' Their values are shown with the signs the query gives them.
                Qry = Qry & " from tran2 where vchtype in(9,3)"
                Qry = Qry & " and trantype=1   "
                Qry = Qry & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) "
                If ReportFilters(1) = "ONE" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlText(ReportFilters(3)) & "' or alias='" & SqlText(ReportFilters(3)) & "')) and vchtype in(9,3)  )  "
                ElseIf ReportFilters(1) = "GROUP" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & TempSelectedAccount & " -1 ) )) "
                ElseIf ReportFilters(1) = "SELECTED" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
                ElseIf ReportFilters(1) = "CATEGORY" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & M_Master.MasterName2Code(ReportFilters(3), 101, 0) & ")) "
                End If

                If ReportFilters(4) = "ONE" Then
                    Qry = Qry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlText(ReportFilters(6)) & "' or alias='" & SqlText(ReportFilters(6)) & "') ) "
                ElseIf ReportFilters(4) = "GROUP" Then
                    Qry = Qry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroupChildString(ReportFilters(5)) & "-1 )) "
                ElseIf ReportFilters(4) = "ALL" Then
                    'ALL 
                    Qry = Qry & ""
                ElseIf ReportFilters(4) = "SELECTED" Then
                    Qry = Qry & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                End If


                Qry = Qry & " group by vchno,vchcode,dated,v4,vchtype,seriescode,mastercode1  "
                Qry = Qry & " order by dated,vchno,vchcode "
                Qry = Qry & "  "
                Qry = Qry & "  "

                rsTran = D2.RunSqlQueryReturn(Qry, 1)


                Dim tmpPartyName As String = ""

                Sn = 1

                ' Each row is handled exactly as in the single-type branches, so the footer totals
                ' add sale and return rows together as returned.
                Do While rsTran.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Do
                    PrgressBar.Value = (Sn / rsTran.RecordCount) * 100
                    Sn = Sn + 1
                    ItemInfo(0) = ""
                    ItemInfo(1) = ""
                    ItemInfo(2) = ""
                    ItemInfo(3) = ""
                    ItemInfo(4) = ""
                    ItemInfo(5) = ""
                    ItemInfo(6) = ""
                    ItemInfo(7) = ""
                    ItemInfo(8) = ""
                    ItemInfo(9) = ""

                    ClosingQty = 0
                    ClosingValue = 0
                    OutwardQty = 0
                    InwardQty = 0
                    OutwardAmount = 0
                    InwardAmount = 0
                    Amount = 0
                    TaxableAmount = 0
                    OutwardTaxableAmount = 0
                    InwardTaxableAmount = 0
                    ClosingDiscount = 0
                    DiscountAmount = 0
                    PackingAmount = 0
                    ExciseAmount = 0

                    If AppGlobals.Comp_CompanyDateType = DateTypeShortDate Then
                        ItemInfo(0) = ShortDateIndianFormat(CDate(rsTran.Fields("dated").Value))
                    Else
                        ItemInfo(0) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                    End If


                    ItemInfo(1) = rsTran.Fields("partyname").Value
                    ItemInfo(2) = Trim(rsTran.Fields("vchno").Value)
                    ItemInfo(3) = (rsTran.Fields("unit").Value)
                    ItemInfo(4) = FormatAmount(rsTran.Fields("qty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(rsTran.Fields("qty").Value), 2)
                    z = 5
                    If ReportFilters(14) = "Y" Then
                        Dim Tmp As Object
                        If rsTran.Fields("qty").Value <> 0 Then
                            If ReportFilters(16) = "Y" Then
                                Tmp = rsTran.Fields("taxable").Value / rsTran.Fields("qty").Value
                            Else
                                Tmp = rsTran.Fields("amt").Value / rsTran.Fields("qty").Value
                            End If
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        Else
                            Tmp = 0
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        End If


                        If ReportFilters(16) = "Y" Then
                            ItemInfo(z) = FormatAmount(rsTran.Fields("taxable").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("taxable").Value), 2)
                        Else
                            ItemInfo(z) = FormatAmount(rsTran.Fields("amt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("amt").Value), 2)
                        End If

                        z += 1

                    End If
                    If ReportFilters(15) = "Y" Then
                        Dim tmpGst As Object
                        tmpGst = Val(rsTran.Fields("igst").Value & "") + Val(rsTran.Fields("cgst").Value & "") + Val(rsTran.Fields("sgst").Value & "")
                        ItemInfo(z) = FormatAmount(tmpGst * -1, 2)

                        If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                        Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(tmpGst * -1), 2)

                        z += 1
                    End If
                    Lvi = New ListViewItem(ItemInfo)

                    Lvi.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("seriescode").Value & ";" & rsTran.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvi)

                    rsTran.MoveNext()
                Loop

            ElseIf ReportFilters(17) = "Nett Sale" Then


                ' The Nett Sale branch selects the same rows as the combined branch. The
                ' difference lies in the loop, which flips the sign of return amounts.
                Qry = "select vchtype,seriescode,vchno,vchcode,dated,sum(v151) as amt,sum(v3) as taxable"
                If ReportFilters(13) = "Main" Then
                    Qry = Qry & " ,sum(v145 * -1) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
                ElseIf ReportFilters(13) = "Sub" Then
                    Qry = Qry & " ,sum(v147 * -1) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
                Else
                    Qry = Qry & " ,sum(v146 * -1) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
                End If

                Qry = Qry & "   , (select sum(igstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as igst,"


                Qry = Qry & "    (select sum(cgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as cgst,"

                Qry = Qry & "    (select sum(sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and itemcode in "
                Qry = Qry & " (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) ) as sgst,"

                Qry = Qry & " (select name from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as partyname  "
                ' Both voucher types are fetched so the per-row logic below can tell a sale (9)
                ' from a return (3).
                Qry = Qry & " from tran2 where vchtype in(9,3)"
                Qry = Qry & " and trantype=1   "
                Qry = Qry & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & SqlText(ReportFilters(0)) & "' or alias='" & SqlText(ReportFilters(0)) & "') ) "
                If ReportFilters(1) = "ONE" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlText(ReportFilters(3)) & "' or alias='" & SqlText(ReportFilters(3)) & "')) and vchtype in(9,3)  )  "
                ElseIf ReportFilters(1) = "GROUP" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & TempSelectedAccount & " -1 ) )) "
                ElseIf ReportFilters(1) = "SELECTED" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
                ElseIf ReportFilters(1) = "CATEGORY" Then
                    Qry = Qry & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & M_Master.MasterName2Code(ReportFilters(3), 101, 0) & ")) "
                End If

                If ReportFilters(4) = "ONE" Then
                    Qry = Qry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlText(ReportFilters(6)) & "' or alias='" & SqlText(ReportFilters(6)) & "') ) "
                ElseIf ReportFilters(4) = "GROUP" Then
                    Qry = Qry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroupChildString(ReportFilters(5)) & "-1 )) "
                ElseIf ReportFilters(4) = "ALL" Then
                    'ALL 
                    Qry = Qry & ""
                ElseIf ReportFilters(4) = "SELECTED" Then
                    Qry = Qry & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                End If


                Qry = Qry & " group by vchno,vchcode,dated,v4,vchtype,seriescode,mastercode1  "
                Qry = Qry & " order by dated,vchno,vchcode "
                Qry = Qry & "  "
                Qry = Qry & "  "

                rsTran = D2.RunSqlQueryReturn(Qry, 1)


                Dim tmpPartyName As String = ""

                Sn = 1

                Do While rsTran.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Do
                    PrgressBar.Value = (Sn / rsTran.RecordCount) * 100
                    Sn = Sn + 1
                    ItemInfo(0) = ""
                    ItemInfo(1) = ""
                    ItemInfo(2) = ""
                    ItemInfo(3) = ""
                    ItemInfo(4) = ""
                    ItemInfo(5) = ""
                    ItemInfo(6) = ""
                    ItemInfo(7) = ""
                    ItemInfo(8) = ""
                    ItemInfo(9) = ""

                    ClosingQty = 0
                    ClosingValue = 0
                    OutwardQty = 0
                    InwardQty = 0
                    OutwardAmount = 0
                    InwardAmount = 0
                    Amount = 0
                    TaxableAmount = 0
                    OutwardTaxableAmount = 0
                    InwardTaxableAmount = 0
                    ClosingDiscount = 0
                    DiscountAmount = 0
                    PackingAmount = 0
                    ExciseAmount = 0

                    ' Only one of the two type blocks runs for a row, because the query keeps
                    ' types 9 and 3 only. The outward or inward totals therefore hold just this
                    ' row's values.
                    If rsTran.Fields("vchtype").Value = 9 Then
                        ' A NULL qty or amt is skipped, which leaves that total at zero for the
                        ' row.
                        If Not IsDBNull(rsTran.Fields("qty").Value) Then
                            OutwardQty = OutwardQty + rsTran.Fields("qty").Value
                        End If
                        If Not IsDBNull(rsTran.Fields("amt").Value) Then
                            OutwardAmount = OutwardAmount + rsTran.Fields("amt").Value
                        End If

                        OutwardTaxableAmount = OutwardTaxableAmount + DiscountAmount + PackingAmount + ExciseAmount

                    End If


                    ' Return rows fill the inward totals with the same NULL handling as sale rows.
                    If rsTran.Fields("vchtype").Value = 3 Then
                        If Not IsDBNull(rsTran.Fields("qty").Value) Then
                            InwardQty = InwardQty + rsTran.Fields("qty").Value
                        End If
                        If Not IsDBNull(rsTran.Fields("amt").Value) Then
                            InwardAmount = InwardAmount + rsTran.Fields("amt").Value
                        End If

                        InwardTaxableAmount = InwardTaxableAmount + DiscountAmount + PackingAmount + ExciseAmount

                    End If

                    If AppGlobals.Comp_CompanyDateType = DateTypeShortDate Then
                        ItemInfo(0) = ShortDateIndianFormat(CDate(rsTran.Fields("dated").Value))
                    Else
                        ItemInfo(0) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                    End If


                    ItemInfo(1) = rsTran.Fields("partyname").Value
                    ItemInfo(2) = Trim(rsTran.Fields("vchno").Value)
                    ItemInfo(3) = (rsTran.Fields("unit").Value)

                    ' One of the two terms is always zero, so Amount equals this row's qty, or 0
                    ' when qty was NULL.
                    Amount = OutwardQty + InwardQty
                    ItemInfo(4) = FormatAmount(Amount, 2)

                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    ' The qty footer adds Amount, which already has NULL treated as zero.
                    Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + Amount, 2)

                    z = 5
                    If ReportFilters(14) = "Y" Then
                        Dim Tmp As Object
                        ' The test reads the field, but the division below uses Amount. The two
                        ' are equal for a non-NULL qty, so this check guards against dividing by
                        ' zero.
                        If rsTran.Fields("qty").Value <> 0 Then
                            If ReportFilters(16) = "Y" Then
                                ' On the taxable basis the row's taxable sum is divided as
                                ' returned, without the sign handling used in the amount basis.
                                Tmp = rsTran.Fields("taxable").Value / Amount
                            Else
                                ' Outward minus inward gives the signed amount: a sale row of amt
                                ' 500 gives +500, and a return row of amt 500 gives -500.
                                TaxableAmount = OutwardAmount - InwardAmount
                                Tmp = FormatAmount(TaxableAmount / Amount, 2)
                            End If
                            ' The price is forced non-negative for display. A return with a signed
                            ' amount of -500 over qty 5 gives -100, which is shown as 100.00.
                            If FormatAmount(Tmp, 2) > 0 Then
                                ItemInfo(z) = FormatAmount(Tmp, 2)
                                z += 1
                            Else
                                ItemInfo(z) = FormatAmount(Tmp * -1, 2)
                                z += 1
                            End If
                        Else
                            Tmp = 0
                            ItemInfo(z) = FormatAmount(Tmp, 2)
                            z += 1
                        End If


                        If ReportFilters(16) = "Y" Then
                            ItemInfo(z) = FormatAmount(rsTran.Fields("taxable").Value, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(rsTran.Fields("taxable").Value), 2)
                        Else
                            ' The Amount column and its footer use the signed value, so returns
                            ' lower the total. For example, a sale of 1000 and a return of 300
                            ' leave 700 in the footer.
                            TaxableAmount = OutwardAmount - InwardAmount
                            ItemInfo(z) = FormatAmount(TaxableAmount, 2)

                            If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                            Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + TaxableAmount, 2)
                        End If

                        z += 1

                    End If
                    ' Tax is shown negated here as well, and its sign does not depend on the
                    ' voucher type.
                    If ReportFilters(15) = "Y" Then
                        Dim tmpGst As Object
                        tmpGst = Val(rsTran.Fields("igst").Value & "") + Val(rsTran.Fields("cgst").Value & "") + Val(rsTran.Fields("sgst").Value & "")
                        ItemInfo(z) = FormatAmount(tmpGst * -1, 2)

                        If Len(Trim(Throw_Total_Footer(z))) = 0 Then Throw_Total_Footer(z) = 0
                        Throw_Total_Footer(z) = FormatAmount(CDbl(Throw_Total_Footer(z)) + CDbl(tmpGst * -1), 2)

                        z += 1
                    End If

                    Lvi = New ListViewItem(ItemInfo)

                    ' The tag carries this row's voucher type, so a net report row still points to
                    ' the original sale or return voucher.
                    Lvi.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("seriescode").Value & ";" & rsTran.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Lvi)

                    rsTran.MoveNext()
                Loop
            End If
        End If

        ' Every call ends here, whether or not it rebuilt the list. reportAbort is left True and
        ' the progress bar is hidden, and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns any value into text for an SQL string literal by doubling each single quote.
    ''' Convert.ToString turns Nothing into an empty string, so a missing filter becomes ''.
    ''' </summary>
    Private Function SqlText(ByVal Value As Object) As String
        ' For example, O'Neil becomes O''Neil, which keeps the quote inside the literal instead of
        ' ending it.
        Return Convert.ToString(Value).Replace("'", "''")
    End Function

End Class
