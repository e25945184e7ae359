' Builds the bill-wise purchase VAT register in a ListView from GSTSummary rows in the filtered
' date range, one row per voucher or, when the item filter is on, per item line. The report method
' sets the header labels and column layout, runs one of two SQL queries, and sorts each row's
' amounts into non-VAT, local taxable, import and capital-asset buckets. It also keeps running
' column totals in Throw_Total_Footer. State is shared with callers through AppGlobals.reportAbort
' and the ReportReload flag, which decide whether a call loads rows or stops a load already under
' way.
Imports ADODB
Partial Public Class VATReportModule
    Sub LoadVATRegister_PurchaseBillWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rscnt As Long

        Dim Cnt As Double
        Dim DispArr() As String
        Dim ITM As ListViewItem
        Dim sql, RegType As String
        Dim rs As ADODB.Recordset
        Dim setcolor As Boolean

        ' A second call while the refresh box is checked and a load has already started only
        ' raises the abort flag and exits. The loop below checks that flag for each row, so this
        ' stops a running load instead of starting a new one.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is passed ByRef, so marking it here lets the caller's next call take the
        ' abort branch above.
        ReportReload = True
        LableHading.Text = "Purchase Register"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Call_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Cnt is reused inside the loop as the running column index for DispArr and
        ' Throw_Total_Footer.
        Cnt = 0
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Bill No. / Import Document Number", 100, HorizontalAlignment.Center)
        ' ReportFilters(2) = "Y" adds a Type column and also widens the voucher types queried
        ' below. The row-filling code must add values in exactly this column order, or the values
        ' shift under the wrong headers.
        If ReportFilters(2) = "Y" Then MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Suppliers Name", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Suppliers Pan", 120, HorizontalAlignment.Left)

        ' ReportFilters(5) = "Y" switches to item detail. It adds three columns here and selects
        ' the per-item SQL branch and classification rules below.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Name Of Item Purchased/ Imported ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity Of Item Purchased/ Imported", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("UOM", 160, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Total Purchase Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Non Vat Purchase/Import", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Purchase", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("VAT Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Import", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Import Vat", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Asset Purchase/Import", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Vat On Captial Purchase/Import", 120, HorizontalAlignment.Center)

        Call LockingAddColumnInLVM(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call ColumnWidthFromBase("VATRegister_PurchasePartyWise", MastList)

        ' All columns together give 16 cells (indices 0 to 15), so 50 slots is more than enough.
        ' Only the first 16 are blanked for each row.
        ReDim DispArr(50)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Lbl_Header2.Text = "TaxPayer's Name: " & AppGlobals.Comp_Name
        ' Dates use the local calendar string only when the company uses the local date type and
        ' Roman output is off. Otherwise they use dd-MM-yyyy; rows follow the same rule.
        If AppGlobals.Comp_CompanyDateType = LocalDateType And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header3.Text = "TaxPeriod:  From: " & LocalDateString(CType(ReportFilters(0), Date)) & " To : " & LocalDateString(CType(ReportFilters(1), Date))
        Else
            Lbl_Header3.Text = "TaxPeriod:  From: " & Format(CType(ReportFilters(0), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(1), Date), "dd-MM-yyyy")
        End If

        Lbl_Header5.Text = "TaxPayer's No.: " & AppGlobals.Comp_PAN

        rs = New Recordset
        Dim vchType As String = "2"
        ' Voucher type 2 is always included, and type 10 is added only when the Type column is
        ' shown.
        If ReportFilters(2) = "Y" Then vchType = "2,10"
        ' In voucher mode, each group is one voucher and party. PurAmt1 sums TaxAmt at a zero tax
        ' rate and PurAmt2 sums TaxAmt at a nonzero rate, so one bill can feed both the non-VAT
        ' and taxable columns.
        If ReportFilters(5) <> "Y" Then
            sql = " SELECT "
            sql = sql & " gs.dated , gs.vchcode , gs.seriescode , gs.vchtype , gs.vchno AS billno,"
            sql = sql & " gs.STPTCode , gs.PartyCode ,"
            sql = sql & " SUM(gs.TaxAmt) AS TaxableAmt, SUM(gs.ItmMainQty) AS Qty, SUM(IIF(gs.TaxRate = 0, gs.TaxAmt, 0)) AS PurAmt1, SUM(IIF(gs.TaxRate <> 0, gs.TaxAmt, 0)) AS PurAmt2,"
            sql = sql & " SUM(gs.ActualAmt) AS PurAmt,  SUM(gs.IGSTAmt) AS IAmt,  SUM(gs.SGSTAmt) AS SAmt,  sum(m1.V2 + m1.V3 + m1.V4) AS ExemptType,"
            sql = sql & " m2.B8 AS CPEnable, m2.V6 AS STPTRegion, m3.name AS PartyName, m3.t12 AS Party_pan,"
            ' Looks up the party's country by following the party record's V20 code to another
            ' master1 row.
            sql = sql & " (select name from master1 where code in (SELECT TOP 1 V20 FROM master1 WHERE code = gs.PartyCode) )  AS PartyCountry"
            sql = sql & " FROM  (((  GSTSummary as gs"
            sql = sql & " LEFT JOIN  master1 as  m1 ON m1.code = gs.TaxCat)"
            sql = sql & " LEFT JOIN  master1 as m2 ON m2.code = gs.STPTCode)"
            sql = sql & " LEFT JOIN  master1 as m3 ON m3.code = gs.PartyCode)"
            sql = sql & " WHERE  gs.vchtype IN (" & vchType & ") AND gs.dated >= " & funcDBDate(CType(ReportFilters(0), Date), 0, False) & " AND gs.dated <= " & funcDBDate(CType(ReportFilters(1), Date), 0, False)
            sql = sql & " GROUP BY"
            sql = sql & " gs.dated, gs.vchcode, gs.seriescode, gs.vchtype, gs.vchno,  gs.STPTCode, gs.PartyCode, "
            sql = sql & "  m2.B8, m2.V6, m3.name, m3.t12 "
            sql = sql & " ORDER BY   gs.dated, gs.vchcode, gs.vchno"
        Else
            sql = " select dated,vchcode,seriescode,vchtype,vchno as billno,TaxCat,STPTCode,PartyCode"
            sql = sql & ",ItemCode,localinterstate,ZeroTaxType  "
            sql = sql & ",sum(TaxAmt) as TaxableAmt,sum(ItmMainQty) as Qty,sum(actualamt) as PurAmt,sum(IGSTAmt) as IAmt,sum(SGSTAmt) as SAmt"
            sql = sql & ",(select V2+V3+V4 from master1 where code=GSTSummary.TaxCat) as ExemptType"
            sql = sql & ",(select B8 from master1 where code=GSTSummary.STPTCode) as CPEnable"
            sql = sql & ",(select V6 from master1 where code=GSTSummary.STPTCode) as STPTRegion"
            sql = sql & ",(select name from master1 as m where m.code=GSTSummary.partycode) as PartyName "
            sql = sql & ",(select name from master1 as m1 where m1.code = (select V20 from master1 as m where m.code=GSTSummary.partycode)) as Partycountry "
            sql = sql & ",(select t12 from master1 as m where m.code=GSTSummary.PartyCode) as Party_pan"
            sql = sql & ",(select name from master1 as m where m.code=GSTSummary.ItemCode) as ItemName "
            sql = sql & ",(select name from master1 as m1 where m1.code = (select v1 from master1 as m where m.code=GSTSummary.itemcode)) as unit"
            sql = sql & " from GSTSummary where vchtype in (" & vchType & ")"

            sql = sql & " and dated >= " & funcDBDate(CType(ReportFilters(0), Date), 0, False) & "  and dated <= " & funcDBDate(CType(ReportFilters(1), Date), 0, False) & " "
            sql = sql & " group by dated,vchcode,seriescode,vchtype,vchno,TaxCat,STPTCode,PartyCode"
            sql = sql & ",ItemCode,TaxRate,localinterstate,ZeroTaxType  "
            sql = sql & " order by dated,vchcode,vchno"
        End If
        rs = New Recordset
        rs = AppGlobals.RunSqlQueryReturn(sql, 1)
        ' rscnt starts at 1, so the first row already shows progress. With 4 records the bar reads
        ' 25, 50, 75 and 100.
        rscnt = 1
        Dim sumPur1, sumPur2, sumImp1, sumImp2, TaxableAmt As Double
        Dim IAmt, SAmt As Double
        Dim TotalTaxableAmt, Importamont, nonImamont, AssetTaxableAmt As Double
        sumPur1 = 0
        sumPur2 = 0
        sumImp1 = 0
        sumImp2 = 0
        TotalTaxableAmt = 0
        nonImamont = 0
        Importamont = 0
        AssetTaxableAmt = 0
        IAmt = 0
        SAmt = 0
        TaxableAmt = 0

        ' Every bucket is reset for each row, so each ListView row shows only its own amounts.
        ' Totals build up only in Throw_Total_Footer.
        Do While rs.EOF = False

            ' The loop needs reportAbort to be False on entry. This method only ever sets it True,
            ' so the caller must clear it before loading.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = ((rscnt / rs.RecordCount) * 100)
            rscnt = rscnt + 1
            DispArr(0) = ""
            DispArr(1) = ""
            DispArr(2) = ""
            DispArr(3) = ""
            DispArr(4) = ""
            DispArr(5) = ""
            DispArr(6) = ""
            DispArr(7) = ""
            DispArr(8) = ""
            DispArr(9) = ""
            DispArr(10) = ""
            DispArr(11) = ""
            DispArr(12) = ""
            DispArr(13) = ""
            DispArr(14) = ""
            DispArr(15) = ""
            sumPur1 = 0.0
            sumPur2 = 0.0
            sumImp1 = 0.0
            sumImp2 = 0.0
            nonImamont = 0
            Importamont = 0
            AssetTaxableAmt = 0
            IAmt = 0
            SAmt = 0
            TaxableAmt = 0
            Cnt = 0

            If IsDBNull(rs.Fields("IAmt").Value) = False Then IAmt = rs.Fields("IAmt").Value
            If IsDBNull(rs.Fields("SAmt").Value) = False Then SAmt = rs.Fields("SAmt").Value
            If IsDBNull(rs.Fields("TaxableAmt").Value) = False Then TaxableAmt = rs.Fields("TaxableAmt").Value

            If ReportFilters(5) <> "Y" Then
                ' A nonzero CPEnable on the STPT master marks a capital-asset purchase. The whole
                ' taxable amount goes to the asset column, and both tax parts go to the capital
                ' VAT column.
                If rs.Fields("CPEnable").Value <> 0 Then
                    AssetTaxableAmt = TaxableAmt
                    Importamont = IAmt + SAmt
                Else
                    ' The zero-rate amount always fills the non-VAT column. Example, local bill:
                    ' PurAmt1 = 100, PurAmt2 = 500, SAmt = 65 gives non-VAT 100, taxable purchase
                    ' 500, VAT 65 and a total of 600.
                    If IsDBNull(rs.Fields("PurAmt1").Value) = False Then sumPur1 = rs.Fields("PurAmt1").Value
                    ' STPTRegion 0 is treated as local and uses SAmt as the VAT. Any other region
                    ' is treated as import and uses IAmt.
                    If rs.Fields("STPTRegion").Value = 0 Then   ' if local 
                        If IsDBNull(rs.Fields("PurAmt2").Value) = False Then sumPur2 = rs.Fields("PurAmt2").Value
                        nonImamont = SAmt
                    Else 'if Import
                        If IsDBNull(rs.Fields("PurAmt2").Value) = False Then sumImp2 = rs.Fields("PurAmt2").Value
                        sumImp1 = IAmt
                    End If
                End If
            Else
                If rs.Fields("CPEnable").Value <> 0 Then
                    AssetTaxableAmt = TaxableAmt
                    Importamont = IAmt + SAmt
                Else
                    ' In item mode the split is by ZeroTaxType rather than by rate. Any type other
                    ' than 4 puts the whole line in non-VAT, and only type 4 reaches the taxable
                    ' local/import columns.
                    If Val(rs.Fields("ZeroTaxType").Value) <> 4 Then sumPur1 = TaxableAmt
                    If Val(rs.Fields("ZeroTaxType").Value) = 4 Then

                        If rs.Fields("STPTRegion").Value = 0 Then   ' if local 
                            sumPur2 = TaxableAmt
                            nonImamont = SAmt
                        Else 'if Import
                            sumImp2 = TaxableAmt
                            sumImp1 = IAmt
                        End If
                    End If
                End If
            End If
            ' The total is the sum of the four base amounts and leaves out all VAT. The capital
            ' example gives TaxableAmt as the total, with its VAT shown separately.
            TotalTaxableAmt = sumPur1 + sumPur2 + sumImp2 + AssetTaxableAmt
            If AppGlobals.Comp_CompanyDateType = LocalDateType And AppGlobals.DateSettingRomanout = False Then
                DispArr(Cnt) = LocalDateString(CType(rs.Fields("dated").Value, Date))
            Else
                DispArr(Cnt) = Format(CType(rs.Fields("dated").Value, Date), "dd-MM-yyyy")
            End If
            Cnt += 1
            ' The column index advances after each cell, so the optional Type and item cells shift
            ' every later index by one or three.
            DispArr(Cnt) = Trim(rs.Fields("billno").Value)
            Cnt += 1
            If ReportFilters(2) = "Y" Then
                DispArr(Cnt) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                Cnt += 1
            End If
            DispArr(Cnt) = rs.Fields("PartyName").Value
            Cnt += 1

            DispArr(Cnt) = rs.Fields("Party_pan").Value
            Cnt += 1

            If ReportFilters(5) = "Y" Then
                DispArr(Cnt) = rs.Fields("ItemName").Value
                Cnt += 1
                DispArr(Cnt) = r2(rs.Fields("Qty").Value, cnSettings.QtyDecimal)
                ' A blank footer slot is seeded with 0 before the CDbl addition, so the first row
                ' for each column starts from zero instead of failing on an empty string.
                If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
                ' Quantity totals are rounded to 2 places on every addition, whatever QtyDecimal
                ' is used for the cell itself.
                Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + CDbl(rs.Fields("Qty").Value), 2)
                Cnt += 1
                DispArr(Cnt) = rs.Fields("unit").Value
                Cnt += 1
            End If
            ' Each amount cell and its footer slot share the same index Cnt. The running total is
            ' rounded to 2 places after each row, so the footer is a sum of rounded partial sums.
            DispArr(Cnt) = NumberToWords.db2(TotalTaxableAmt, cnCyririx.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + TotalTaxableAmt, 2)
            Cnt += 1
            ' The non-VAT and asset cells are formatted to 2 places, while the other amount cells
            ' use CurrencyDecimalPlace.
            DispArr(Cnt) = NumberToWords.db2(sumPur1, 2)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + sumPur1, 2)
            Cnt += 1
            DispArr(Cnt) = NumberToWords.db2(sumPur2, cnCyririx.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + sumPur2, 2)
            Cnt += 1
            DispArr(Cnt) = NumberToWords.db2(nonImamont, cnCyririx.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + nonImamont, 2)
            Cnt += 1
            DispArr(Cnt) = NumberToWords.db2(sumImp2, cnCyririx.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + sumImp2, 2)
            Cnt += 1
            DispArr(Cnt) = NumberToWords.db2(sumImp1, cnCyririx.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + sumImp1, 2)
            Cnt += 1
            DispArr(Cnt) = NumberToWords.db2(AssetTaxableAmt, 2)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + AssetTaxableAmt, 2)
            Cnt += 1
            DispArr(Cnt) = NumberToWords.db2(Importamont, cnCyririx.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then Throw_Total_Footer(Cnt) = 0
            Throw_Total_Footer(Cnt) = NumberToWords.db2(CDbl(Throw_Total_Footer(Cnt)) + Importamont, 2)
            Cnt += 1
            Call VbAddItemInLVM(MastList, DispArr, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
            ITM = New ListViewItem(DispArr)
            ' The row tag packs voucher code, voucher type and series code, each followed by a
            ' semicolon, so the bill can be traced from the row.
            ITM.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("Vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"
            MastList.Items.Add(ITM)
            rs.MoveNext()
        Loop
        ' The footer array is replaced by what VbAddTotalFooter returns, and the caller sees it
        ' through the ByRef parameter.
        Throw_Total_Footer = VbAddTotalFooter(MastList, Throw_Total_Footer)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call ColumnWidthFromBase("VATRegister_PurchaseBillWise", MastList)
        ' Raising reportAbort after a complete load means a later loop stops at once unless the
        ' flag is cleared first.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub

    Sub LoadVATRegister_SalePartyWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

    End Sub

End Class
