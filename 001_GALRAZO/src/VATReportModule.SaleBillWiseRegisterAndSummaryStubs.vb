' Fills a ListView with a VAT sales register for a date range, with one row per sale voucher or
' one per voucher item, and passes running column totals back through a footer array. The register
' loader first runs a reload guard, then builds columns from the ReportFilters flags and sets the
' header labels. It runs one of two SQL queries over GSTSummary and master1, sorts each row's
' amounts into non-VAT, taxable, VAT and zero-rated buckets, and writes the cells in column order.
' State is shared through AppGlobals.reportAbort, which stops the row loop, and through the ByRef
' ReportReload flag, which makes a later call with the refresh box ticked return at once. The six
' summary loaders share the same signature but only run that guard.
Imports System.Math
Imports ADODB
Partial Public Class VATReportModule

    ''' <summary>
    ''' ReportFilters is read by index: 0 and 1 are the start and end dates of the period, and "Y"
    ''' at 2 adds the Type column and voucher type 3 to the query. "Y" at 5 switches from bill rows
    ''' to item rows. ReportReload and Throw_Total_Footer are ByRef, so the reload flag and the
    ''' accumulated totals set here are what the caller sees afterwards.
    ''' </summary>
    Public Sub LoadVATRegister_SaleBillWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Holds the index of the next FieldValues cell to fill. Because two optional column groups
        ' shift later positions, every cell write goes through this counter instead of a fixed
        ' index.
        Dim ColCount As Double
        ' Once a load has set ReportReload, a call with the refresh box ticked only raises
        ' reportAbort, hides the bar and returns. DoEvents lets pending UI messages run so the
        ' hidden bar repaints. On a first call ReportReload is False, so the report builds and the
        ' flag is set for the next call.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Sales Register"

        ' Columns are cleared along with items because the column set depends on the filters and
        ' can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        Call Block_Hide_Labels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ColCount = 0

        ' Block Coulmn Headings Code
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
        ' Columns are added in exactly the order the row loop writes cells. These are Dated, Bill
        ' No., optional Type, name, PAN, three optional item columns, then eight amount and export
        ' columns: 13 columns with no options and 16 with both.
        MastList.Columns.Add("Bill No.", 100, HorizontalAlignment.Center)
        ' The same flag also adds voucher type 3 to the query, so the Type column only appears
        ' when more than one voucher type can be listed.
        If ReportFilters(2) = "Y" Then MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)

        MastList.Columns.Add("Buyers Name", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Buyers Pan", 120, HorizontalAlignment.Left)

        ' With both optional groups on, indices run from Dated at 0 to Export Document Date at 15,
        ' and Quantity Of Item sits at index 6. The quantity footer total is stored at that index.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Name Of Item", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity Of Item", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("UOM", 160, HorizontalAlignment.Left)
        End If

        ' This column is filled with the sum of the non-VAT, taxable and zero-rated amounts; the
        ' VAT amount is not included.
        MastList.Columns.Add("Total Sale Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Non Vat Sales", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Sales", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("VAT Amount", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Export Zero Rated", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Country Of Export ", 120, HorizontalAlignment.Center)
        MastList.Columns.Add("Export Document No.", 120, HorizontalAlignment.Center)
        MastList.Columns.Add("Export Document Date", 120, HorizontalAlignment.Center)


        Call Add_Columns_TotalDesign(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call RefreshListView("VATRegister_SaleBillWise", MastList)
        ' Block End


        Dim FieldValues(50) As String
        ' FieldValues has 51 slots but at most 16 cells are used. BeginUpdate suspends repainting
        ' while rows are added, and both the abort exit and the normal end call EndUpdate to
        ' balance it.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.BeginUpdate()



        Lbl_Header2.Text = "TaxPayer's Name: " & AppGlobals.Comp_Name
        ' The same date-format test is repeated for each row's date, so header and rows use
        ' matching formats.
        If AppGlobals.Comp_CompanyDateType = CompanyDateEngType And Not AppGlobals.DateSettingRomanout Then
            Lbl_Header3.Text = "TaxPeriod:  From: " & DateGet(ReportFilters(0)) & " To : " & DateGet(ReportFilters(1))
        Else
            Lbl_Header3.Text = "TaxPeriod:  From: " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' This text is spliced into the IN clause of either query. Type 9 is always listed and
        ' type 3 only when the Type column is shown.
        Dim VchForSQL As String = "9"
        If ReportFilters(2) = "Y" Then VchForSQL = "9,3"


        Lbl_Header5.Text = "TaxPayer's No.: " & AppGlobals.Comp_PAN


        Dim RS As Recordset, tmpentercnt As Long
        Dim ZeroRatedSaleAmount, NonVatSales, GstTotalAmt, TaxableSales As Double
        Dim VatSales, VatAmount, TotalSale, IGSTAmount, SGSTAmount As Double
        Dim SQLQuery As String
        ' The bill-level query groups by voucher, party and STPT code and joins master1 three
        ' times: for tax category, STPT settings and party. PurAmt1 sums TaxAmt on zero-rate lines
        ' and PurAmt2 on other lines. For a bill with lines of -100 at rate 0 and -500 at another
        ' rate, PurAmt1 is -100, PurAmt2 is -500 and TaxableAmt is -600. Partycountry follows the
        ' party's V20 code to a master name.
        If ReportFilters(5) <> "Y" Then
            SQLQuery = SQLQuery & " SELECT "
            SQLQuery = SQLQuery & " gs.dated,gs.vchcode, gs.seriescode,  gs.vchtype,  gs.vchno AS billno , gs.STPTCode ,"
            SQLQuery = SQLQuery & " gs.PartyCode , gs.localinterstate ,"
            SQLQuery = SQLQuery & " SUM(gs.TaxAmt) AS TaxableAmt, SUM(gs.ItmMainQty) AS Qty, SUM(IIf(gs.TaxRate = 0, gs.TaxAmt, 0)) AS PurAmt1,"
            SQLQuery = SQLQuery & " SUM(IIf(gs.TaxRate <> 0, gs.TaxAmt, 0)) AS PurAmt2,  SUM(gs.actualamt) AS PurAmt,"
            SQLQuery = SQLQuery & " SUM(gs.IGSTAmt) AS IAmt, SUM(gs.SGSTAmt) AS SAmt, SUM(m1.V2 + m1.V3 + m1.V4) AS ExemptType,"
            SQLQuery = SQLQuery & " m2.B8 AS CPEnable, m2.V6 AS STPTRegion, p1.name AS PartyName, p1.t12 AS Party_pan,"
            SQLQuery = SQLQuery & " (select name from master1  as m  where m.code =(select top 1 V20 from master1 as n where n.code=  gs.PartyCode )) as Partycountry"
            SQLQuery = SQLQuery & "  FROM  (((GSTSummary as gs"
            SQLQuery = SQLQuery & "  LEFT JOIN master1 AS m1 ON (m1.code = gs.TaxCat ))"
            SQLQuery = SQLQuery & "  LEFT JOIN master1 AS m2 ON (m2.code = gs.STPTCode))"
            SQLQuery = SQLQuery & "  LEFT JOIN master1 AS p1 ON (p1.code = gs.PartyCode))"
            ' Both date bounds are inclusive, and the dates reach the SQL text through GetSQLDate.
            SQLQuery = SQLQuery & " WHERE gs.vchtype in (" & VchForSQL & ") and gs.dated >=  " & GetSQLDate(CDate(ReportFilters(0)), 0, False) & "   and gs.dated <=  " & GetSQLDate(CDate(ReportFilters(1)), 0, False)
            SQLQuery = SQLQuery & " GROUP BY  gs.dated,gs.vchcode,gs.seriescode,gs.vchtype,gs.vchno,gs.STPTCode,gs.PartyCode,gs.localinterstate,"
            SQLQuery = SQLQuery & " m2.B8,m2.V6,p1.name,p1.t12 "
            SQLQuery = SQLQuery & " ORDER BY  gs.dated, gs.vchcode,  gs.vchno"
        Else
            ' The item-level query also groups by ItemCode, TaxRate and ZeroTaxType, so one bill
            ' gives a row per item and rate. Names, unit, PAN and country come from correlated
            ' subqueries rather than joins. There are no PurAmt1 or PurAmt2 columns, so the loop
            ' classifies these rows by ZeroTaxType instead.
            SQLQuery = " select dated,vchcode,seriescode,vchtype,vchno as billno,TaxCat,STPTCode,PartyCode"
            SQLQuery = SQLQuery & ",ItemCode,localinterstate,ZeroTaxType  "
            SQLQuery = SQLQuery & ",sum(TaxAmt) as TaxableAmt,sum(ItmMainQty) as Qty,sum(IGSTAmt) as IAmt,sum(SGSTAmt) as SAmt ,sum(actualamt) as PurAmt"
            SQLQuery = SQLQuery & ",(select V2+V3+V4 from master1 where code=GSTSummary.TaxCat) as ExemptType"
            SQLQuery = SQLQuery & ",(select B8 from master1 where code=GSTSummary.STPTCode) as CPEnable"
            SQLQuery = SQLQuery & ",(select V6 from master1 where code=GSTSummary.STPTCode) as STPTRegion"
            SQLQuery = SQLQuery & ",(select name from master1 as m where m.code=GSTSummary.partycode) as PartyName "
            SQLQuery = SQLQuery & ",(select name from master1 as m1 where m1.code = (select V20 from master1 as m where m.code=GSTSummary.partycode)) as Partycountry "
            SQLQuery = SQLQuery & ",(select t12 from master1 as m where m.code=GSTSummary.PartyCode) as Party_pan"
            SQLQuery = SQLQuery & ",(select name from master1 as m where m.code=GSTSummary.ItemCode) as ItemName "
            SQLQuery = SQLQuery & ",(select name from master1 as m1 where m1.code = (select v1 from master1 as m where m.code=GSTSummary.itemcode)) as unit"
            SQLQuery = SQLQuery & " from GSTSummary where vchtype in (" & VchForSQL & ")"
            SQLQuery = SQLQuery & " and dated >= " & GetSQLDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & GetSQLDate(CDate(ReportFilters(1)), 0, False)
            SQLQuery = SQLQuery & " group by dated,vchcode,seriescode,vchtype,vchno,TaxCat,STPTCode,PartyCode"
            SQLQuery = SQLQuery & ",ItemCode,TaxRate,localinterstate,ZeroTaxType  "
            SQLQuery = SQLQuery & " order by dated,vchcode,vchno"
        End If


        RS = New Recordset
        ' The returned recordset replaces the new instance, and its RecordCount drives the
        ' progress bar below.
        RS = AppGlobals.RunSqlQueryReturn(SQLQuery, 1)
        ' This local counter is separate from AppGlobals.tmpentercnt. It starts at 1 so the first
        ' row already shows its share of the bar.
        tmpentercnt = 1
        NonVatSales = 0
        VatSales = 0
        VatAmount = 0
        TotalSale = 0
        ZeroRatedSaleAmount = 0
        GstTotalAmt = 0
        IGSTAmount = 0
        SGSTAmount = 0
        TaxableSales = 0
        While Not RS.EOF

            ' The flag is tested before each row. If it is set, rows already added stay, updates
            ' resume and the method returns without computing totals. This method never clears the
            ' flag and sets it on completion, so it must be False on entry or no rows load.
            If AppGlobals.reportAbort Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' The value is the share of rows reached. With 4 records the bar shows 25, 50, 75 and
            ' 100.
            PrgressBar.Value = (tmpentercnt / RS.RecordCount) * 100
            tmpentercnt = tmpentercnt + 1
            ' Clearing indices 0 to 15 covers the widest 16-column layout. Blanking matters
            ' because the PAN cell is only written when not null, so without it a previous row's
            ' PAN would carry over.
            FieldValues(0) = ""
            FieldValues(1) = ""
            FieldValues(2) = ""
            FieldValues(3) = ""
            FieldValues(4) = ""
            FieldValues(5) = ""
            FieldValues(6) = ""
            FieldValues(7) = ""
            FieldValues(8) = ""
            FieldValues(9) = ""
            FieldValues(10) = ""
            FieldValues(11) = ""
            FieldValues(12) = ""
            FieldValues(13) = ""
            FieldValues(14) = ""
            FieldValues(15) = ""

            ' The per-row buckets restart at zero so a row only shows its own amounts. GstTotalAmt
            ' needs no reset because it is fully recomputed from these.
            NonVatSales = 0
            VatSales = 0
            VatAmount = 0
            TotalSale = 0
            ZeroRatedSaleAmount = 0
            IGSTAmount = 0
            SGSTAmount = 0
            TaxableSales = 0
            ' A null sum leaves the matching amount at 0.
            If Not IsDBNull(RS.Fields("IAmt").Value) Then IGSTAmount = RS.Fields("IAmt").Value
            If Not IsDBNull(RS.Fields("SAmt").Value) Then SGSTAmount = RS.Fields("SAmt").Value
            If Not IsDBNull(RS.Fields("TaxableAmt").Value) Then TaxableSales = RS.Fields("TaxableAmt").Value

            ' In bill mode, STPTRegion 1 puts the whole taxable amount into the zero-rated bucket
            ' with no VAT. Any other region splits the amount by the zero-rate and non-zero-rate
            ' sums and takes VAT as SGST plus IGST.
            If ReportFilters(5) <> "Y" Then
                If RS.Fields("STPTRegion").Value = 1 Then
                    ZeroRatedSaleAmount = TaxableSales
                Else

                    If Not IsDBNull(RS.Fields("PurAmt2").Value) Then VatSales = RS.Fields("PurAmt2").Value

                    VatAmount = (SGSTAmount + IGSTAmount)

                    If Not IsDBNull(RS.Fields("PurAmt1").Value) Then NonVatSales = RS.Fields("PurAmt1").Value

                End If
            Else
                ' In item mode each row has one tax setting. In a region other than 1, ZeroTaxType
                ' 4 makes the row taxable with VAT, and any other value makes the whole amount
                ' non-VAT.
                If RS.Fields("STPTRegion").Value = 1 Then
                    ZeroRatedSaleAmount = TaxableSales
                Else
                    If Val(RS.Fields("ZeroTaxType").Value) = 4 Then
                        VatSales = TaxableSales
                        VatAmount = (SGSTAmount + IGSTAmount)
                    Else
                        NonVatSales = TaxableSales
                    End If
                End If
            End If

            ' Stored amounts are negated for display. For non-VAT -100, taxable -500 and
            ' zero-rated 0, the total is 600 and the cells show 100 and 500. A VAT amount of -65
            ' shows as 65 in its own column and is left out of the total.
            GstTotalAmt = (NonVatSales * -1 + VatSales * -1 + ZeroRatedSaleAmount * -1)
            If RS.Fields("ExemptType").Value = 0 And RS.Fields("STPTRegion").Value = 0 Then
            End If


            If RS.Fields("ExemptType").Value <> 0 And RS.Fields("STPTRegion").Value = 0 Then
            End If
            ' The counter restarts for each row, and cells follow the column order built above.
            ColCount = 0

            If AppGlobals.Comp_CompanyDateType = CompanyDateEngType And Not AppGlobals.DateSettingRomanout Then
                FieldValues(ColCount) = DateGet(RS.Fields("dated").Value)
            Else
                FieldValues(ColCount) = Format(CDate(RS.Fields("dated").Value), "dd-MM-yyyy")
            End If

            ColCount = ColCount + 1
            FieldValues(ColCount) = Trim(RS.Fields("billno").Value)
            ColCount = ColCount + 1

            ' The Type cell is written under the same filter that added its column, which keeps
            ' later cells aligned.
            If ReportFilters(2) = "Y" Then
                FieldValues(ColCount) = AppGlobals.Vchtype2ShortName(RS.Fields("vchtype").Value)
                ColCount = ColCount + 1
            End If

            FieldValues(ColCount) = RS.Fields("PartyName").Value

            ColCount = ColCount + 1
            If Not IsDBNull(RS.Fields("Party_pan").Value) Then FieldValues(ColCount) = RS.Fields("Party_pan").Value
            ColCount = ColCount + 1

            ' Quantity is negated like the amounts and rounded with Rqd to the stock quantity
            ' decimals. Its footer total is kept at 2 decimals.
            If ReportFilters(5) = "Y" Then
                FieldValues(ColCount) = RS.Fields("ItemName").Value
                ColCount = ColCount + 1
                FieldValues(ColCount) = Rqd(RS.Fields("qty").Value * -1, ItmStkRecLevel.QtyDecimal)
                ' Footer cells are strings indexed by column. A blank cell is seeded with 0 so the
                ' addition is numeric, and the running total is re-formatted after each row. A
                ' first row adding 600 turns "" into the formatted 600, and the next row adds to
                ' that.
                If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + CDbl(RS.Fields("qty").Value * -1), 2)
                ColCount = ColCount + 1
                FieldValues(ColCount) = RS.Fields("unit").Value
                ColCount = ColCount + 1
            End If

            ' The cell uses the company currency decimal places, while the footer total always
            ' uses 2.
            FieldValues(ColCount) = FormatAmount(GstTotalAmt, ComCur.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + GstTotalAmt, 2)
            ColCount = ColCount + 1
            FieldValues(ColCount) = FormatAmount(NonVatSales * -1, ComCur.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + (NonVatSales * -1), 2)
            ColCount = ColCount + 1
            FieldValues(ColCount) = FormatAmount(VatSales * -1, ComCur.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + (VatSales * -1), 2)
            ColCount = ColCount + 1
            FieldValues(ColCount) = FormatAmount(VatAmount * -1, ComCur.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + (VatAmount * -1), 2)
            ColCount = ColCount + 1
            ' Unlike the other amount cells, the zero-rated cell uses a fixed 2 decimals.
            FieldValues(ColCount) = FormatAmount(ZeroRatedSaleAmount * -1, 2)
            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
            Throw_Total_Footer(ColCount) = FormatAmount(Throw_Total_Footer(ColCount) + (ZeroRatedSaleAmount * -1), 2)
            ColCount = ColCount + 1

            ' Only rows with localinterstate 1 show the party country, and appending "" turns a
            ' null country into an empty string. Export document number and date are always blank.
            ' Both branches advance the counter by 3, so every row ends at the same column count.
            If RS.Fields("localinterstate").Value = 1 Then
                FieldValues(ColCount) = RS.Fields("Partycountry").Value & ""
                ColCount = ColCount + 1
                FieldValues(ColCount) = ""
                ColCount = ColCount + 1
                FieldValues(ColCount) = ""
                ColCount = ColCount + 1
            Else
                FieldValues(ColCount) = ""
                ColCount = ColCount + 1
                FieldValues(ColCount) = ""
                ColCount = ColCount + 1
                FieldValues(ColCount) = ""
                ColCount = ColCount + 1

            End If


            ' A ListViewItem is also built from the same FieldValues, so it carries all 51 entries
            ' as subitems, including ones with no column. Its Tag holds the voucher code, type and
            ' series code, each followed by a semicolon.
            Call AddDataToListView(MastList, FieldValues, RS.Fields("Vchcode").Value, 1, 1, 1, 0)
            Dim ListViewItemForSelection As New ListViewItem(FieldValues)
            ListViewItemForSelection.Tag = RS.Fields("Vchcode").Value & ";" & RS.Fields("Vchtype").Value & ";" & RS.Fields("seriescode").Value & ";"
            MastList.Items.Add(ListViewItemForSelection)


            RS.MoveNext()
        End While
        ' FinalTotal receives the accumulated footer array and its result replaces it, so the
        ' caller gets the final totals through the ByRef parameter.
        Throw_Total_Footer = FinalTotal(MastList, Throw_Total_Footer)
        MastList.EndUpdate()

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call RefreshListView("VATRegister_SaleBillWise", MastList)
        ' reportAbort is left set on completion, the same state the reload guard leaves.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Tax-rate-wise summary. After the reload guard passes, it only sets ReportReload and returns,
    ''' leaving the list, labels and footer array untouched.
    ''' </summary>
    Public Sub LoadVATSummaries_TaxRateWiseSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

    End Sub

    ''' <summary>
    ''' Item-wise purchase and import summary. Apart from the shared guard it does nothing, so
    ''' MastList keeps whatever it held before the call.
    ''' </summary>
    Public Sub LoadVATSummaries_ItemWisePurchaseImportSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

    End Sub
    ''' <summary>
    ''' Item-wise sale and export summary. A passing guard sets ReportReload, so a later call with
    ''' refresh ticked raises reportAbort and returns.
    ''' </summary>
    Public Sub LoadVATSummaries_ItemWiseSaleExportSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

    End Sub
    ''' <summary>
    ''' Party-wise purchase and import summary. It runs only the reload guard; no query is made and
    ''' no columns or totals are produced.
    ''' </summary>
    Public Sub LoadVATSummaries_PartyWisePurchaseImportSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If


    End Sub
    ''' <summary>
    ''' Party-wise sale and export summary. It has the same guard-only body, so the progress bar is
    ''' hidden only when the guard fires.
    ''' </summary>
    Public Sub LoadVATSummaries_PartyWiseSaleExportSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If


    End Sub
    ''' <summary>
    ''' Item-wise purchase summary. Like the other summary loaders, it toggles only ReportReload and
    ''' the AppGlobals flags.
    ''' </summary>
    Public Sub LoadVATSummaries_ItemWisePurchaseSummary(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If


    End Sub

End Class
