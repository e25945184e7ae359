' Builds the purchase return VAT register in a ListView, with one row per return voucher, or one
' row per item line when ReportFilters(4) is "Y". The loader sets up the grid columns and header
' labels and runs one GSTSummary query for voucher type 10 within the filter dates. It then splits
' each row's amounts into non-VAT, taxable, import and capital buckets, flips their sign for
' display and adds them to running footer totals. Progress, the abort flag and the reload flag are
' shared with the caller through ByRef parameters and AppGlobals. The part-wise sale return loader
' only runs the reload guard.
Imports System.Math
Partial Public Class VATReportModule

    ''' <summary>
    ''' Works in two phases across calls. A call with the refresh box unticked or ReportReload False
    ''' builds the report and raises the flag. A later call with both set only hides the progress
    ''' bar. Column positions shift with ReportFilters(4), so the header columns, the cell array and
    ''' the footer indexes must stay in the same order.
    ''' </summary>
    Sub LoadVATRegister_PurchaseReturnBillWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                                        ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                        ByRef Lbl_Footer1 As Label, _
                                        ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                        ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ProgressIndex As Long
        ' Leaves the grid untouched when the refresh box is ticked and a load has already
        ' happened. Otherwise the flag is raised, so the next refreshed call takes this early
        ' exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        Dim SqlString As String = ""
        LableHading.Text = "Purchase Return Book"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Resetting here matters because the totals below add to whatever Throw_Total_Footer
        ' already holds, treating blank entries as 0.
        Call Reset_Header_Footer_info(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim Col As Double = 0
        ' Columns 0-3 always appear. With item detail on, item name, quantity and UOM take 4-6,
        ' which moves the eight amount columns from 4-11 to 7-14.
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Bill No. / Import Document Number", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Suppliers Name", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Suppliers Pan", 120, HorizontalAlignment.Left)


        ' The same ReportFilters(4) test also picks the query and decides which cells each row
        ' fills below.
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Name Of Item Purchased/ Imported ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity Of Item Purchased/ Imported", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("UOM", 160, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Total Purchase Return Amount", 120, HorizontalAlignment.Right)

        MastList.Columns.Add("Non Vat Purchase Return/Import", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Purchase", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("VAT Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Import", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Import Vat", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Asset Purchase Return/Import", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Vat On Captial Purchase Return/Import", 120, HorizontalAlignment.Center)
        Call FormatGridColumns(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call loadShortcuts("VATRegister_PurchaseReturnBillWise", MastList)
        ' Holds one row's cells. Only slots 0-15 are cleared per row, which covers the 12 or 15
        ' columns in use.
        Dim ArrListStr(50) As String
        Dim vchtypeString As String
        Dim iSalesRetVatAmt As Double = 0
        Dim iSalesRetVatAmt2 As Double = 0
        Dim iSalesRetVatAmt3 As Double = 0
        Dim iSalesRetAmt As Double = 0
        Dim iSalesRetTaxAble As Double = 0
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Lbl_Header2.Text = "TaxPayer's Name: " & AppGlobals.Comp_Name
        ' The period uses the local calendar only when the company date type is LocalDateType and
        ' DateSettingRomanout is False; otherwise it prints as dd-MM-yyyy. Row dates below follow
        ' the same rule.
        If AppGlobals.Comp_CompanyDateType = LocalDateType And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header3.Text = "TaxPeriod:  From: " & ToLocalDate(ReportFilters(0)) & " To : " & ToLocalDate(ReportFilters(1))
        Else
            Lbl_Header3.Text = "TaxPeriod:  From: " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        Lbl_Header5.Text = "TaxPayer's No.: " & AppGlobals.Comp_PAN

        Dim RsBillWise As New ADODB.Recordset
        vchtypeString = "10"
        If ReportFilters(4) <> "Y" Then
            ' The bill-wise query returns one row per voucher, series, party, STPT code,
            ' local/interstate flag and zero-tax type. PurAmt1 sums the taxable amount of
            ' zero-rate lines and PurAmt2 that of non-zero lines, so a bill mixing rates splits
            ' across the non-VAT and taxable columns.
            SqlString = " SELECT  MIN(gs.dated) AS dated, "
            SqlString = SqlString & "   gs.VchCode AS VchCode, "
            SqlString = SqlString & "   gs.seriescode AS seriescode, "
            SqlString = SqlString & "   gs.vchtype AS vchtype, "
            SqlString = SqlString & "   gs.vchno AS billno, "
            SqlString = SqlString & "    gs.STPTCode AS STPTCode, "
            SqlString = SqlString & "   gs.PartyCode AS PartyCode, "
            SqlString = SqlString & "   gs.localinterstate AS localinterstate, "
            SqlString = SqlString & "  gs.ZeroTaxType AS ZeroTaxType, "
            SqlString = SqlString & "   SUM(gs.TaxAmt) AS TaxableAmt, "
            SqlString = SqlString & "   SUM(gs.ItmMainQty) AS Qty,"
            SqlString = SqlString & "   SUM(iif( gs.TaxRate = 0 , gs.TaxAmt , 0 )) AS PurAmt1,"
            SqlString = SqlString & " SUM(iif( gs.TaxRate <> 0 , gs.TaxAmt , 0 )) AS PurAmt2,"
            SqlString = SqlString & "   SUM(gs.ActualAmt) AS PurAmt, "
            SqlString = SqlString & "   SUM(gs.IGSTAmt) AS IAmt, "
            SqlString = SqlString & "   SUM(gs.SGSTAmt) AS SAmt,"
            SqlString = SqlString & "  (SELECT B8 FROM master1 WHERE code = gs.STPTCode) AS CPEnable,"
            SqlString = SqlString & " (SELECT V6 FROM master1 WHERE code = gs.STPTCode) AS STPTRegion,"
            SqlString = SqlString & " (SELECT name FROM master1 WHERE code = gs.PartyCode) AS PartyName,"
            ' Partycountry is looked up two levels deep: the party's V20 code, then the name held
            ' under that code.
            SqlString = SqlString & " (SELECT name FROM master1 WHERE code = (SELECT V20 FROM master1 WHERE code = gs.PartyCode)) AS Partycountry,"
            SqlString = SqlString & " (SELECT t12 FROM master1 WHERE code = gs.PartyCode) AS Party_pan"
            SqlString = SqlString & "  FROM  GSTSummary AS gs"
            SqlString = SqlString & "   WHERE  gs.vchtype IN (" & vchtypeString & ") "
            ' Both date bounds are inclusive.
            SqlString = SqlString & "   and gs.dated >=  " & cDate2(CDate(ReportFilters(0)), 0, False)
            SqlString = SqlString & "   and gs.dated <=  " & cDate2(CDate(ReportFilters(1)), 0, False)
            ' Because dated is part of the grouping, MIN(gs.dated) equals that date, and a voucher
            ' whose lines carry two dates yields two rows.
            SqlString = SqlString & "    GROUP BY  gs.dated , gs.VchCode, gs.seriescode, gs.vchtype, gs.vchno, gs.STPTCode, gs.PartyCode, gs.localinterstate ,gs.ZeroTaxType"
            SqlString = SqlString & "   ORDER BY  gs.dated , gs.vchcode , gs.vchno "
        Else
            ' The item-wise query adds TaxCat, ItemCode and TaxRate to the grouping, giving one
            ' row per item and rate within a voucher. It also fetches the item name, and the unit
            ' name through the item's v1 code.
            SqlString = " select dated,vchcode,seriescode,vchtype,vchno as billno,TaxCat,STPTCode,PartyCode"
            SqlString = SqlString & ",ItemCode,localinterstate,ZeroTaxType  "
            SqlString = SqlString & ",sum(TaxAmt) as TaxableAmt,sum(ItmMainQty) as Qty,sum(ActualAmt) as PurAmt,sum(IGSTAmt) as IAmt,sum(SGSTAmt) as SAmt"
            SqlString = SqlString & ",(select V2+V3+V4 from master1 where code=GSTSummary.TaxCat) as ExemptType"
            SqlString = SqlString & ",(select B8 from master1 where code=GSTSummary.STPTCode) as CPEnable"
            SqlString = SqlString & ",(select V6 from master1 where code=GSTSummary.STPTCode) as STPTRegion"
            SqlString = SqlString & ",(select name from master1 as m where m.code=GSTSummary.partycode) as PartyName "
            SqlString = SqlString & ",(select name from master1 as m1 where m1.code = (select V20 from master1 as m where m.code=GSTSummary.partycode)) as Partycountry "
            SqlString = SqlString & ",(select t12 from master1 as m where m.code=GSTSummary.PartyCode) as Party_pan"
            SqlString = SqlString & ",(select name from master1 as m where m.code=GSTSummary.ItemCode) as ItemName "
            SqlString = SqlString & ",(select name from master1 as m1 where m1.code = (select v1 from master1 as m where m.code=GSTSummary.itemcode)) as unit"
            SqlString = SqlString & " from GSTSummary where vchtype in (" & vchtypeString & ")"
            SqlString = SqlString & " and dated >= " & cDate2(CDate(ReportFilters(0)), 0, False)
            SqlString = SqlString & "  and dated <= " & cDate2(CDate(ReportFilters(1)), 0, False)
            SqlString = SqlString & " group by dated,vchcode,seriescode,vchtype,vchno,TaxCat,STPTCode,PartyCode"
            SqlString = SqlString & ",ItemCode,TaxRate,localinterstate,ZeroTaxType  "
            SqlString = SqlString & " order by dated,vchcode,vchno"
        End If
        Dim rsBillwise_a As New ADODB.Recordset
        ' Every row comes from this single recordset, and its RecordCount drives the progress bar.
        rsBillwise_a = QueryExecutor.RunSqlQueryReturn(SqlString, 1)
        ProgressIndex = 1
        Dim diffexempted As Double = 0
        Dim diffexempted2 As Double = 0
        Dim diffexempted3 As Double = 0
        Dim Purchasetaxamt As Double = 0
        Dim iSaleTaxAmt As Double = 0
        Dim iTaxableAmt As Double = 0

        Do While rsBillwise_a.EOF = False

            ' Leaving here keeps the rows added so far but skips the footer totals and leaves the
            ' progress bar visible.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' ProgressIndex starts at 1, so the bar counts the current row as done. For example,
            ' row 3 of 12 gives 3 / 12 * 100 = 25.
            PrgressBar.Value = ProgressIndex / rsBillwise_a.RecordCount * 100
            ProgressIndex += 1
            ArrListStr(0) = ""

            ArrListStr(1) = ""
            ArrListStr(2) = ""
            ArrListStr(3) = ""
            ArrListStr(4) = ""
            ArrListStr(5) = ""
            ArrListStr(6) = ""
            ArrListStr(7) = ""
            ArrListStr(8) = ""
            ArrListStr(9) = ""
            ArrListStr(10) = ""
            ArrListStr(11) = ""
            ArrListStr(12) = ""
            ArrListStr(13) = ""
            ArrListStr(14) = ""
            ArrListStr(15) = ""


            ' Every bucket is reset per row so amounts from one voucher never carry into the next.
            ' A row that matches no branch shows zeros.
            iSalesRetVatAmt3 = 0
            iSalesRetVatAmt2 = 0
            iSalesRetVatAmt = 0
            iSalesRetAmt = 0
            iSalesRetTaxAble = 0
            iSaleTaxAmt = 0
            iTaxableAmt = 0
            diffexempted = 0
            diffexempted2 = 0
            diffexempted3 = 0
            Purchasetaxamt = 0
            Col = 0

            ' IGST, SGST and the taxable sum stay 0 when the column is null.
            If IsDBNull(rsBillwise_a("IAmt").value) = False Then
                iSaleTaxAmt = rsBillwise_a("IAmt").value
            End If
            If IsDBNull(rsBillwise_a("SAmt").value) = False Then
                Purchasetaxamt = rsBillwise_a("SAmt").value
            End If
            If IsDBNull(rsBillwise_a("TaxableAmt").value) = False Then
                iTaxableAmt = rsBillwise_a("TaxableAmt").value
            End If
            If ReportFilters(4) <> "Y" Then
                ' Capital rows (CPEnable non-zero) put the whole taxable amount in the asset
                ' column and IGST plus SGST in the capital VAT column, whatever the region or
                ' rate.
                If rsBillwise_a("CPEnable").value <> 0 Then
                    diffexempted2 = iTaxableAmt
                    diffexempted3 = iSaleTaxAmt + Purchasetaxamt
                Else
                    ' Zero-rate amounts go to the non-VAT column before the region split decides
                    ' where the rest goes.
                    If IsDBNull(rsBillwise_a("PurAmt1").value) = False Then
                        iSalesRetVatAmt = rsBillwise_a("PurAmt1").value
                    End If
                    ' A region of 0 books the amount and the SGST as ordinary VAT. Any other region
                    ' sends the amount at a non-zero rate and the IGST to the import columns.
                    If rsBillwise_a("STPTRegion").value = 0 Then
                        If IsDBNull(rsBillwise_a("PurAmt2").value) = False Then
                            iSalesRetVatAmt2 = rsBillwise_a("PurAmt2").value
                        End If
                        iSalesRetVatAmt3 = Purchasetaxamt
                    Else
                        If IsDBNull(rsBillwise_a("PurAmt2").value) = False Then
                            iSalesRetTaxAble = rsBillwise_a("PurAmt2").value
                        End If
                        iSalesRetAmt = iSaleTaxAmt
                    End If
                End If
            Else
                ' Item-wise rows have no PurAmt1/PurAmt2 split, so ZeroTaxType decides. Any value
                ' other than 4 puts the whole taxable amount in the non-VAT column, while 4
                ' applies the same region split as the bill-wise branch.
                If rsBillwise_a("CPEnable").value <> 0 Then
                    diffexempted2 = iTaxableAmt
                    diffexempted3 = iSaleTaxAmt + Purchasetaxamt
                Else
                    If Val(rsBillwise_a("ZeroTaxType").value) <> 4 Then
                        iSalesRetVatAmt = iTaxableAmt
                    End If
                    If Val(rsBillwise_a("ZeroTaxType").value) = 4 Then
                        If rsBillwise_a("STPTRegion").value = 0 Then
                            iSalesRetVatAmt2 = iTaxableAmt
                            iSalesRetVatAmt3 = Purchasetaxamt
                        Else
                            iSalesRetTaxAble = iTaxableAmt
                            iSalesRetAmt = iSaleTaxAmt
                        End If
                    End If
                End If
            End If

            ' The total column is the negated sum of the non-VAT, taxable, import and asset
            ' buckets; tax amounts are left out. Example: bill-wise, region 0, PurAmt1 -200,
            ' PurAmt2 -1000, SGST -130 gives non-VAT 200, taxable 1000, VAT 130 and a total of
            ' 1200.
            diffexempted = iSalesRetVatAmt * -1 + iSalesRetVatAmt2 * -1 + iSalesRetTaxAble * -1 + diffexempted2 * -1

            If AppGlobals.Comp_CompanyDateType = LocalDateType And AppGlobals.DateSettingRomanout = False Then
                ArrListStr(Col) = ToLocalDate(rsBillwise_a("dated").value)
            Else
                ArrListStr(Col) = Format(CDate(rsBillwise_a("dated").value), "dd-MM-yyyy")
            End If
            Col += 1

            ' The bill number is trimmed; party name and PAN are copied as returned.
            ArrListStr(Col) = (Trim(rsBillwise_a("billno").value))
            Col += 1
            ArrListStr(Col) = (rsBillwise_a("PartyName").value)
            Col += 1
            ArrListStr(Col) = (rsBillwise_a("Party_pan").value)
            Col += 1

            If ReportFilters(4) = "Y" Then
                ArrListStr(Col) = (rsBillwise_a("ItemName").value)
                Col += 1

                ' Quantity is shown with the inventory quantity decimals but totalled at 2 places,
                ' with its sign flipped like the amounts.
                ArrListStr(Col) = (FormatQuantity((rsBillwise_a("Qty").value * -1), InventorySettings.QtyDecimal))
                If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
                Throw_Total_Footer(Col) = FormatDecimal((Throw_Total_Footer(Col) + CDbl(rsBillwise_a("Qty").value * -1)), 2)
                Col += 1

                ArrListStr(Col) = (rsBillwise_a("unit").value)
                Col += 1

            End If
            ArrListStr(Col) = (FormatDecimal(diffexempted, DefaultInfoSettings.CurrencyDecimalPlace))
            ' Each footer cell starts at 0 when blank, then accumulates at the same Col index as
            ' its grid cell, rounded to 2 places on every add. The non-VAT and asset cells are
            ' also displayed at 2 places, the other amounts at the currency setting.
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + diffexempted, 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(iSalesRetVatAmt * -1, 2))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (iSalesRetVatAmt * -1), 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(iSalesRetVatAmt2 * -1, DefaultInfoSettings.CurrencyDecimalPlace))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (iSalesRetVatAmt2 * -1), 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(iSalesRetVatAmt3 * -1, DefaultInfoSettings.CurrencyDecimalPlace))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (iSalesRetVatAmt3 * -1), 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(iSalesRetTaxAble * -1, DefaultInfoSettings.CurrencyDecimalPlace))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (iSalesRetTaxAble * -1), 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(iSalesRetAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (iSalesRetAmt * -1), 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(diffexempted2 * -1, 2))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (diffexempted2 * -1), 2)
            Col += 1

            ArrListStr(Col) = (FormatDecimal(diffexempted3 * -1, DefaultInfoSettings.CurrencyDecimalPlace))
            If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
            Throw_Total_Footer(Col) = FormatDecimal(Throw_Total_Footer(Col) + (diffexempted3 * -1), 2)
            Col += 1


            FillArray(MastList, ArrListStr, rsBillwise_a("Vchcode").value, 1, 1, 1, 0)
            Dim ListItem As New ListViewItem(ArrListStr)
            ' The tag joins voucher code, type and series code, each followed by a semicolon, e.g.
            ' "45;10;3;".
            ListItem.Tag = rsBillwise_a("Vchcode").value & ";" & rsBillwise_a("Vchtype").value & ";" & rsBillwise_a("seriescode").value & ";"
            MastList.Items.Add(ListItem)
            rsBillwise_a.MoveNext()
        Loop
        ' The array returned by FooterTotalGrid replaces the running totals and goes back to the
        ' caller through the ByRef parameter.
        Throw_Total_Footer = FooterTotalGrid(MastList, Throw_Total_Footer)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The abort flag is raised on completion, the same as in the early-exit path at the top.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Runs only the shared reload guard. On a refreshed repeat call it hides the progress bar and
    ''' exits; otherwise it raises ReportReload without building any grid.
    ''' </summary>
    Sub LoadVATRegister_SaleReturnPartWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                                           ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                            ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                            ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
    End Sub
End Class
