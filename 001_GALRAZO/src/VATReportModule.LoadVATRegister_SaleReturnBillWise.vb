' Builds the sale-return VAT register in a ListView. It sets up the columns and header labels,
' queries GSTSummary for voucher type 3 within the inclusive date range in ReportFilters(0) and
' ReportFilters(1), and turns each result row into a list item while keeping per-column running
' totals in Throw_Total_Footer. ReportFilters(4) = "Y" switches the report from one row per bill
' to one row per item and tax rate, which adds item name, quantity and unit columns. A later call
' made while RefreshReport is checked and ReportReload is already True does not rebuild the list;
' it raises AppGlobals.reportAbort, which the row loop checks before each record.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Public Class VATReportModule

    ''' <summary>
    ''' Either stops a running load or fills MastList from scratch, depending on the checkbox and
    ''' ReportReload. Controls, flags and the footer array are passed ByRef so that the caller sees
    ''' the new ReportReload and totals. The party-wise purchase loader below takes the same
    ''' argument list.
    ''' </summary>
    Public Sub LoadVATRegister_SaleReturnBillWise(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim reccount As Long
        Dim ColoumNo As Double
        Dim RowData() As String
        Dim TmpstrQuery As String
        Dim subRecordSet As ADODB.Recordset

        Dim itm As ListViewItem
        Dim NonVatPur, TaxPur, PurTaxRate, ExptVal, CGSTVal, SGSTVal, IGSTVal As Double

        ' This is the stop branch. It sets the global abort flag and hides the bar, and DoEvents
        ' lets pending UI messages run so a loop already reading records can see the flag.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        Else
            ' Marks the report as loaded, so the next call made with RefreshReport checked takes
            ' the stop branch above instead of rebuilding the list.
            ReportReload = True
            LableHading.Text = "Sale Return Book"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ClearAllHeadingLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ColoumNo = 0
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Buyers Name", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Buyers Pan", 120, HorizontalAlignment.Left)

            ' The item-wise mode inserts three columns after Buyers Pan. This shifts every later
            ' column index by three: 12 columns in bill-wise mode, 15 in item-wise mode.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Name Of Item", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Quantity Of Item", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("UOM", 160, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Total Sale-Return Amount", 120, HorizontalAlignment.Right)

            MastList.Columns.Add("Non Vat Sale-Return", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Sale-Return", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("VAT Amount", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Export Zero Rated", 120, HorizontalAlignment.Right)

            MastList.Columns.Add("Country Of Export ", 120, HorizontalAlignment.Center)
            MastList.Columns.Add("Export Document No.", 120, HorizontalAlignment.Center)
            MastList.Columns.Add("Export Document Date", 120, HorizontalAlignment.Center)
            LvwColumnSelect(MastList)
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Applies the column layout stored under this report key. The same call is repeated
            ' after the rows are filled.
            LoadListColumnsFromDataBase("VATRegister_SaleReturnBillWise", MastList)

            ' One buffer of 51 strings is reused for every row. Only slots 0 to 15 are blanked per
            ' record, which covers the 15 columns of the item-wise layout.
            ReDim RowData(50)
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.BeginUpdate()

            Lbl_Header2.Text = "TaxPayer's Name: " & AppGlobals.Comp_Name
            ' The AD company date type without the DateSettingRomanout flag goes through
            ' GetDateString. Any other setting prints the dates as dd-MM-yyyy. The row loop
            ' repeats the same choice for each bill date.
            If AppGlobals.Comp_CompanyDateType = CmpDateType_AD And Not AppGlobals.DateSettingRomanout Then
                Lbl_Header3.Text = "TaxPeriod:  From: " & GetDateString(ReportFilters(0)) & " To : " & GetDateString(ReportFilters(1))
            Else
                Lbl_Header3.Text = "TaxPeriod:  From: " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")

            End If

            Lbl_Header5.Text = "TaxPayer's No.: " & AppGlobals.Comp_PAN

            ' Bill-wise query: groups by voucher, so each bill gives one row. PurAmt1 sums TaxAmt
            ' where TaxRate is 0 and PurAmt2 sums TaxAmt where it is not, so the loop can split a
            ' bill without a rate column. For example, lines of 1000 at rate 13 and 200 at rate 0
            ' give PurAmt2 1000 and PurAmt1 200.
            If ReportFilters(4) <> "Y" Then
                TmpstrQuery = " SELECT  gs.dated, gs.vchcode , gs.seriescode , gs.vchtype ,  gs.vchno  as billno ,  gs.TaxCat ,"
                TmpstrQuery = TmpstrQuery & "  gs.STPTCode ,  gs.PartyCode ,   gs.localinterstate ,  gs.ZeroTaxType ,  SUM(gs.TaxAmt) AS TaxableAmt,"
                TmpstrQuery = TmpstrQuery & "  SUM(gs.ItmMainQty) AS Qty,  SUM(IIF(gs.TaxRate = 0, gs.TaxAmt, 0)) AS PurAmt1,  SUM(IIF(gs.TaxRate <> 0, gs.TaxAmt, 0)) AS PurAmt2,"
                TmpstrQuery = TmpstrQuery & " SUM(gs.ActualAmt) AS PurAmt,  SUM(gs.IGSTAmt) AS IAmt,  SUM(gs.SGSTAmt) AS SAmt, m1.V2 + m1.V3 + m1.V4 AS ExemptType,"
                TmpstrQuery = TmpstrQuery & "  m2.B8 AS CPEnable,  m2.V6 AS STPTRegion, m4.name AS PartyName,  m4.t12 AS Party_pan , "
                ' Country is the master1 name found by following the party's V20 code. The export
                ' columns further down use it.
                TmpstrQuery = TmpstrQuery & " (select name from master1  as m  where m.code =(SELECT  V20 FROM master1 WHERE code = gs.PartyCode)) as  Partycountry "
                TmpstrQuery = TmpstrQuery & " from ((   GSTSummary AS gs "
                TmpstrQuery = TmpstrQuery & " LEFT JOIN  master1 AS m1 ON m1.code = gs.TaxCat )"
                TmpstrQuery = TmpstrQuery & " LEFT JOIN  master1 AS m2 ON m2.code = gs.STPTCode )"
                TmpstrQuery = TmpstrQuery & " LEFT JOIN  master1 AS m4 ON m4.code = gs.PartyCode  "
                TmpstrQuery = TmpstrQuery & " WHERE   gs.vchtype IN (3) "
                TmpstrQuery = TmpstrQuery & "  and gs.dated >=  " & DateToStringFormat(CDate(ReportFilters(0)), 0, False) & "   and gs.dated <=  " & DateToStringFormat(CDate(ReportFilters(1)), 0, False)
                TmpstrQuery = TmpstrQuery & " GROUP BY   gs.dated, gs.vchcode, gs.seriescode, gs.vchtype, gs.vchno, gs.STPTCode, gs.PartyCode, gs.localinterstate, "
                TmpstrQuery = TmpstrQuery & " m1.V2, m1.V3, m1.V4, m2.B8, m2.V6, m4.name, m4.t12, gs.TaxCat, gs.ZeroTaxType"
                TmpstrQuery = TmpstrQuery & "  ORDER BY  gs.dated, gs.vchcode, gs.vchno "
            Else
                ' Item-wise query: adds ItemCode and TaxRate to the grouping, so a bill yields one
                ' row per item and rate. Lookups are done as correlated subqueries, and the unit
                ' is the name of the master referenced by the item's v1.
                TmpstrQuery = " select dated,vchcode,seriescode,vchtype,vchno as billno,TaxCat,STPTCode,PartyCode,ItemCode,localinterstate,ZeroTaxType"
                TmpstrQuery = TmpstrQuery & ",sum(TaxAmt) as TaxableAmt,sum(ItmMainQty) as Qty,sum(ActualAmt) as PurAmt,sum(IGSTAmt) as IAmt,sum(SGSTAmt) as SAmt"
                TmpstrQuery = TmpstrQuery & ",(select V2+V3+V4 from master1 where code=GSTSummary.TaxCat) as ExemptType"
                TmpstrQuery = TmpstrQuery & ",(select B8 from master1 where code=GSTSummary.STPTCode) as CPEnable"
                TmpstrQuery = TmpstrQuery & ",(select V6 from master1 where code=GSTSummary.STPTCode) as STPTRegion"
                TmpstrQuery = TmpstrQuery & ",(select name from master1 as m where m.code=GSTSummary.partycode) as PartyName "
                TmpstrQuery = TmpstrQuery & ",(select name from master1 as m1 where m1.code = (select V20 from master1 as m where m.code=GSTSummary.partycode)) as Partycountry "
                TmpstrQuery = TmpstrQuery & ",(select t12 from master1 as m where m.code=GSTSummary.PartyCode) as Party_pan"
                TmpstrQuery = TmpstrQuery & ",(select name from master1 as m where m.code=GSTSummary.ItemCode) as ItemName "
                TmpstrQuery = TmpstrQuery & ",(select name from master1 as m1 where m1.code = (select v1 from master1 as m where m.code=GSTSummary.itemcode)) as unit"
                TmpstrQuery = TmpstrQuery & " from GSTSummary where   "
                TmpstrQuery = TmpstrQuery & " vchtype in (3) "
                ' Both date bounds are inclusive.
                TmpstrQuery = TmpstrQuery & " and dated >= " & DateToStringFormat(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & DateToStringFormat(CDate(ReportFilters(1)), 0, False) & ""
                TmpstrQuery = TmpstrQuery & " group by dated,vchcode,seriescode,vchtype,vchno,TaxCat,STPTCode,PartyCode,ItemCode,TaxRate,localinterstate,ZeroTaxType"
                TmpstrQuery = TmpstrQuery & " order by dated,vchno,vchcode"

            End If

            subRecordSet = New ADODB.Recordset
            subRecordSet = AppGlobals.RunSqlQueryReturn(TmpstrQuery, 1)

            Dim NetPurAmount As Double
            Dim TaxAmt As Double
            ' These accumulators are zeroed again at the top of every record. Without that, an
            ' export or taxable value from an earlier row would carry into a row that does not set
            ' it.
            CGSTVal = 0
            SGSTVal = 0
            IGSTVal = 0
            ExptVal = 0
            NonVatPur = 0
            PurTaxRate = 0
            TaxPur = 0
            NetPurAmount = 0
            TaxAmt = 0
            reccount = 1
            While Not subRecordSet.EOF

                ' Checked before each record. Once the flag is up, the rows added so far stay in
                ' the list, and the method returns without recalculating the footer through
                ' GetListTotal.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' The value is computed before reccount is incremented. With 4 records, the bar
                ' shows 25, 50, 75 and then 100.
                PrgressBar.Value = (reccount / subRecordSet.RecordCount) * 100
                reccount = reccount + 1

                RowData(0) = ""
                RowData(1) = ""
                RowData(2) = ""
                RowData(3) = ""
                RowData(4) = ""
                RowData(5) = ""
                RowData(6) = ""
                RowData(7) = ""
                RowData(8) = ""
                RowData(9) = ""
                RowData(10) = ""
                RowData(11) = ""
                RowData(12) = ""
                RowData(13) = ""
                RowData(14) = ""
                RowData(15) = ""
                CGSTVal = 0
                SGSTVal = 0
                IGSTVal = 0
                ExptVal = 0
                NonVatPur = 0
                PurTaxRate = 0
                TaxPur = 0
                NetPurAmount = 0
                TaxAmt = 0
                ' Null sums leave the value at 0 instead of assigning DBNull to a Double.
                If IsDBNull(subRecordSet.Fields("IAmt").Value) = False Then
                    IGSTVal = subRecordSet.Fields("IAmt").Value
                End If
                If IsDBNull(subRecordSet.Fields("SAmt").Value) = False Then
                    SGSTVal = subRecordSet.Fields("SAmt").Value
                End If
                If IsDBNull(subRecordSet.Fields("TaxableAmt").Value) = False Then
                    TaxAmt = subRecordSet.Fields("TaxableAmt").Value
                End If


                ' In bill-wise mode, a region of 1 puts the whole TaxableAmt in the export column.
                ' Otherwise TaxAmt is split by rate into non-VAT (rate 0) and taxable (other
                ' rates), and VAT is SGST plus IGST.
                If ReportFilters(4) <> "Y" Then
                    If subRecordSet.Fields("STPTRegion").Value = 1 Then
                        ExptVal = TaxAmt
                    Else
                        If IsDBNull(subRecordSet.Fields("PurAmt2").Value) = False Then
                            TaxPur = subRecordSet.Fields("PurAmt2").Value
                        End If

                        PurTaxRate = SGSTVal + IGSTVal
                        If IsDBNull(subRecordSet.Fields("PurAmt1").Value) = False Then
                            NonVatPur = subRecordSet.Fields("PurAmt1").Value
                        End If

                    End If
                Else
                    If subRecordSet.Fields("STPTRegion").Value = 1 Then
                        ExptVal = TaxAmt
                    Else
                        ' Item-wise split: ZeroTaxType 4 counts the row as taxable with SGST plus
                        ' IGST as VAT. Any other value puts the whole TaxableAmt in the non-VAT
                        ' column. A region of 1 still overrides both and sends the amount to
                        ' export.
                        If Val(subRecordSet.Fields("ZeroTaxType").Value) = 4 Then
                            TaxPur = TaxAmt
                            PurTaxRate = SGSTVal + IGSTVal
                        Else
                            NonVatPur = TaxAmt
                        End If
                    End If

                End If
                ' The total is the sum of the three buckets, and only one or two of them are
                ' non-zero per row. In the bill-wise example with 1000 taxable and 200 non-VAT,
                ' the total is 1200.
                NetPurAmount = NonVatPur + TaxPur + ExptVal


                ' ColoumNo walks the row left to right and doubles as the index into
                ' Throw_Total_Footer, so each total sits under its own column. It must match the
                ' column order added above.
                ColoumNo = 0

                If AppGlobals.Comp_CompanyDateType = CmpDateType_AD And Not AppGlobals.DateSettingRomanout Then
                    RowData(ColoumNo) = GetDateString(subRecordSet.Fields("dated").Value)
                Else
                    RowData(ColoumNo) = Format(CDate(subRecordSet.Fields("dated").Value), "dd-MM-yyyy")
                End If

                ColoumNo = ColoumNo + 1
                ' Trim removes padding around the voucher number in the Bill No. column.
                RowData(ColoumNo) = Trim(subRecordSet.Fields("billno").Value)

                ColoumNo = ColoumNo + 1
                RowData(ColoumNo) = subRecordSet.Fields("PartyName").Value

                ColoumNo = ColoumNo + 1
                RowData(ColoumNo) = subRecordSet.Fields("Party_pan").Value
                ColoumNo = ColoumNo + 1


                If ReportFilters(4) = "Y" Then
                    RowData(ColoumNo) = subRecordSet.Fields("ItemName").Value
                    ColoumNo = ColoumNo + 1
                    ' Quantity uses the inventory quantity decimal setting for display. Its total,
                    ' at index 5 in item-wise mode, is rounded to 2 places.
                    RowData(ColoumNo) = Format_Amount(subRecordSet.Fields("qty").Value, InventorySettings.QtyDecimal)
                    ' A blank footer slot is seeded with 0 before adding, so the first row's
                    ' addition starts from a number rather than an empty string.
                    If Len(Trim(Throw_Total_Footer(ColoumNo))) = 0 Then
                        Throw_Total_Footer(ColoumNo) = 0
                    End If
                    Throw_Total_Footer(ColoumNo) = Math_Round(Throw_Total_Footer(ColoumNo) + CDbl(subRecordSet.Fields("qty").Value), 2)
                    ColoumNo = ColoumNo + 1
                    RowData(ColoumNo) = subRecordSet.Fields("unit").Value
                    ColoumNo = ColoumNo + 1

                End If
                ' Money cells are rounded to the company currency decimals, but their running
                ' totals are rounded to 2 places. The export cell is also rounded to 2.
                RowData(ColoumNo) = Math_Round(NetPurAmount, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColoumNo))) = 0 Then
                    Throw_Total_Footer(ColoumNo) = 0
                End If
                Throw_Total_Footer(ColoumNo) = Math_Round(Throw_Total_Footer(ColoumNo) + NetPurAmount, 2)

                ColoumNo = ColoumNo + 1
                RowData(ColoumNo) = Math_Round(NonVatPur, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColoumNo))) = 0 Then
                    Throw_Total_Footer(ColoumNo) = 0
                End If
                Throw_Total_Footer(ColoumNo) = Math_Round(Throw_Total_Footer(ColoumNo) + NonVatPur, 2)
                ColoumNo = ColoumNo + 1
                RowData(ColoumNo) = Math_Round(TaxPur, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColoumNo))) = 0 Then
                    Throw_Total_Footer(ColoumNo) = 0
                End If
                Throw_Total_Footer(ColoumNo) = Math_Round(Throw_Total_Footer(ColoumNo) + TaxPur, 2)
                ColoumNo = ColoumNo + 1
                RowData(ColoumNo) = Math_Round(PurTaxRate, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColoumNo))) = 0 Then
                    Throw_Total_Footer(ColoumNo) = 0
                End If
                Throw_Total_Footer(ColoumNo) = Math_Round(Throw_Total_Footer(ColoumNo) + PurTaxRate, 2)
                ColoumNo = ColoumNo + 1
                RowData(ColoumNo) = Math_Round(ExptVal, 2)
                If Len(Trim(Throw_Total_Footer(ColoumNo))) = 0 Then
                    Throw_Total_Footer(ColoumNo) = 0
                End If
                Throw_Total_Footer(ColoumNo) = Math_Round(Throw_Total_Footer(ColoumNo) + ExptVal, 2)
                ColoumNo = ColoumNo + 1
                ' When localinterstate is 1, the country column shows the party's country, and
                ' appending "" turns a null name into an empty cell. Export document number and
                ' date are left blank in both branches.
                If subRecordSet.Fields("localinterstate").Value = 1 Then
                    RowData(ColoumNo) = subRecordSet.Fields("Partycountry").Value & ""
                    ColoumNo = ColoumNo + 1
                    RowData(ColoumNo) = ""
                    ColoumNo = ColoumNo + 1
                    RowData(ColoumNo) = ""
                    ColoumNo = ColoumNo + 1
                Else
                    RowData(ColoumNo) = ""
                    ColoumNo = ColoumNo + 1
                    RowData(ColoumNo) = ""
                    ColoumNo = ColoumNo + 1
                    RowData(ColoumNo) = ""
                    ColoumNo = ColoumNo + 1
                End If


                ' TagMasterDisplay receives the row buffer and the voucher code before the item is
                ' created from that buffer.
                TagMasterDisplay(MastList, RowData, subRecordSet.Fields("Vchcode").Value, 1, 1, 1, 0)

                itm = New ListViewItem(RowData)
                ' The Tag holds voucher code, voucher type and series code, each followed by a
                ' semicolon, including the last. Code that opens the voucher from this row can
                ' read it by splitting on ";".
                itm.Tag = subRecordSet.Fields("Vchcode").Value & ";" & subRecordSet.Fields("Vchtype").Value & ";" & subRecordSet.Fields("seriescode").Value & ";"
                MastList.Items.Add(itm)
                subRecordSet.MoveNext()
            End While

            ' The footer array is replaced by whatever GetListTotal returns for the filled list.
            ' The per-row sums built up in the loop are passed in as its second argument.
            Throw_Total_Footer = GetListTotal(MastList, Throw_Total_Footer)
            MastList.EndUpdate()

            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            LoadListColumnsFromDataBase("VATRegister_SaleReturnBillWise", MastList)
            ' Setting reportAbort after a finished load puts the flag in the same state the stop
            ' branch leaves it in.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If


    End Sub

    ''' <summary>
    ''' Has the same signature as the sale-return loader, but its body is empty, so a call changes
    ''' none of the passed controls, arrays or flags.
    ''' </summary>
    Public Sub LoadVATRegister_PurchasePartyWise(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

    End Sub


End Class
