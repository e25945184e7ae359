' Fills a ListView with a salesman-wise voucher report at one of two levels: one row per voucher
' (SalemanVoucherWise_L2), or one row per item line of a single voucher (SalemanVoucherWise_L3).
' ReportFilters picks the salesman slot, the salesman scope, the date range and the voucher types.
' From these the code builds a SQL query, runs it through QueryExecutor.RunSqlQueryReturn and adds
' each record as a row. Bill, quantity, amount and commission-amount totals build up in
' Throw_Total_Footer, one slot per column position. ReportReload, RefreshReport and the
' ReportOptions abort flags decide whether a call rebuilds the list at all.
Option Strict Off
Option Explicit On

Imports System.Management
Imports System.Data.SqlClient
Imports ADODB
Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by index: 0 is the salesman slot, 1 the scope (ALL/GROUP/ONE), 2 the
    ''' salesman or group name, 3 and 4 the date range, 5 a "Y" flag that widens the voucher types,
    ''' and 6 the voucher category. Index 7 is the I_L3_Check flag in L2 mode, but the voucher code
    ''' in L3 mode, where index 8 is the flag. The L2 row Tag writes indices 0 to 6, then vchcode,
    ''' then I_L3_Check, which matches the L3 layout.
    ''' </summary>
    Public Sub LoadSalemanVoucherWise_L2_L3(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, Optional ByVal NewMasterType As String = "SalemanVoucherWise_L2")
        Dim str1 As String
        Dim PartyCodeFilter As String
        Dim ListItem As System.Windows.Forms.ListViewItem
        Dim k As Double
        Dim j As Double
        Dim Rs As Recordset
        Dim cnt As Integer
        Dim SalemanFldsName As String
        Dim InvoiceFldsName As String
        Dim SumInvoiceFldsName As String
        Dim i As Integer
        Dim vchCodeGrp As Long
        Dim brCode As String
        Dim vchtypeinst2 As String
        Dim I_L3_Check As Boolean
        Dim ExtraItem() As String
        ' Once a report has loaded (ReportReload True) and the refresh box is ticked, nothing is
        ' rebuilt; only the abort flags are set and the progress bar is hidden.
        If (RefreshReport.Checked And ReportReload) Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so the next call with RefreshReport ticked takes the short path
            ' above.
            ReportReload = True
            LableHading.Text = "Salesman Wise"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ReportSetLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Defaults for salesman slot 1; they stay in force when ReportFilters(0) matches none
            ' of the three slot names below.
            SalemanFldsName = "v84"
            SumInvoiceFldsName = ",t2.v90,t2.v93"
            InvoiceFldsName = ",sum(t2.v90) as cumm,sum(t2.v93) as cummAmt"
            PartyCodeFilter = " and t2.v96 <> 0 "
            I_L3_Check = False

            ' The flag sits at a different index per level because in L3 mode index 7 holds the
            ' voucher code passed down from the L2 row Tag.
            If NewMasterType = "SalemanVoucherWise_L3" Then
                If (ReportFilters(8) = "True") Then
                    I_L3_Check = True
                End If

            Else
                If (ReportFilters(7) = "True") Then
                    I_L3_Check = True
                End If

            End If

            ' Each salesman slot has its own tran2 field triple: code v84/v85/v86, cumm from
            ' v90/v91/v92 and cummAmt from v93/v94/v95. With I_L3_Check, cummAmt becomes Max
            ' instead of sum, so a per-line value repeated across grouped rows is counted once.
            ' The party filter also moves from a tran2 field to a tran1 field.
            If (ReportFilters(0) = "SaleMan 1") Then
                SalemanFldsName = "v84"
                SumInvoiceFldsName = ",t2.v90,t2.v93"
                If I_L3_Check = True Then
                    InvoiceFldsName = ",sum(t2.v90) as cumm,Max(t2.v93) as cummAmt"
                Else
                    InvoiceFldsName = ",sum(t2.v90) as cumm,sum(t2.v93) as cummAmt"
                End If
                If I_L3_Check = True Then
                    PartyCodeFilter = " and t1.v6 <> 0 "
                Else
                    PartyCodeFilter = " and t2.v96 <> 0 "
                End If
            ElseIf (ReportFilters(0) = "SaleMan 2") Then
                SalemanFldsName = "v85"
                SumInvoiceFldsName = ",t2.v91,t2.v94"
                If I_L3_Check = True Then
                    InvoiceFldsName = ",sum(t2.v91) as cumm,Max(t2.v94) as cummAmt"

                Else
                    InvoiceFldsName = ",sum(t2.v91) as cumm,sum(t2.v94) as cummAmt"
                End If
                If I_L3_Check = True Then

                    PartyCodeFilter = " and t1.v13 <> 0 "
                Else
                    PartyCodeFilter = " and t2.v97 <> 0 "
                End If
            ElseIf (ReportFilters(0) = "SaleMan 3") Then
                SalemanFldsName = "v86"
                SumInvoiceFldsName = ",t2.v92,t2.v95"
                If I_L3_Check = True Then
                    InvoiceFldsName = ",sum(t2.v92) as cumm,Max(t2.v95) as cummAmt"

                Else
                    InvoiceFldsName = ",sum(t2.v92) as cumm,sum(t2.v95) as cummAmt"
                End If
                If I_L3_Check = True Then
                    PartyCodeFilter = " and t1.v18 <> 0 "
                Else
                    PartyCodeFilter = " and t2.v98 <> 0 "
                End If
            End If
            ' Column order here must match the order in which ExtraItem is filled per row, and the
            ' Throw_Total_Footer slot order. L2 has 8 columns (bill at 4, qty 5, amount 6, comm.
            ' amount 7). L3 inserts Item Name at 5 and Sale/Pur. Comm. at 8, shifting the rest to
            ' qty 6, amount 7 and comm. amount 9.
            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchtype", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill Amount", 100, HorizontalAlignment.Center)
            If NewMasterType = "SalemanVoucherWise_L3" Then
                MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale/Pur. Amt.", 100, HorizontalAlignment.Right)

            If NewMasterType = "SalemanVoucherWise_L3" Then
                MastList.Columns.Add("Sale/Pur. Comm.", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Sale/Pur. Comm.(Amt)", 100, HorizontalAlignment.Right)
            ' Eleven slots (0 to 10) cover the widest layout of ten L3 columns; the unused
            ' trailing slots stay empty strings.
            ReDim ExtraItem(10)
            SetFormatCaptionExtra(NewMasterType, MastList)
            SetColumnVisibilityExtraFld(MastList)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Lbl_Header2.Text = ReportFilters(0)
            ' Only the header text depends on the scope here; the query is narrowed further down,
            ' and only for "ONE".
            If (ReportFilters(1) = "ALL") Then
                Lbl_Header4.Text = "Salesman Name : All Salesman "
            ElseIf (ReportFilters(1) = "GROUP") Then
                Lbl_Header4.Text = "Salesman Group :  " & ReportFilters(2)
            ElseIf (ReportFilters(1) = "ONE") Then
                Lbl_Header4.Text = "Salesman Name  :  " & ReportFilters(2)
            End If

            ' When the company date type equals DateFormatTag, the filter dates are text that
            ' ConvertTextDateToFromDate renders. Otherwise they are parsed with CDate and shown as
            ' dd-MM-yyyy.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & ConvertTextDateToFromDate(ReportFilters(3)) & " To : " & ConvertTextDateToFromDate(ReportFilters(4))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            Dim vchtypeinst As String

            ' vchCodeGrp starts at -9999 so the first record never matches a previous voucher and
            ' always prints its header fields.
            brCode = 0
            vchCodeGrp = -9999
            ' The "-1" seed keeps the IN list non-empty even when no salesman setting is enabled,
            ' and lets every type be appended with a leading comma. For example, with sale and
            ' receipt enabled and flag "Y", the list becomes "-1,9,3,14".
            vchtypeinst = "-1"

            ' For ALL, the voucher types come from the salesman configuration flags; flag "Y" adds
            ' the paired code for sale (3 beside 9) and purchase (10 beside 2).
            If ReportFilters(6) = "ALL" Then


                If ReportFilters(5) = "Y" Then

                    If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                        '* Sales
                        vchtypeinst = vchtypeinst & ",9,3"
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                        '* Purchase
                        vchtypeinst = vchtypeinst & ",2,10"
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                        '* Payment
                        vchtypeinst = vchtypeinst & ",19"
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                        '* Receipt
                        vchtypeinst = vchtypeinst & ",14"
                    End If
                Else
                    If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                        '* Sales
                        vchtypeinst = vchtypeinst & ",9"
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                        '* Purchase
                        vchtypeinst = vchtypeinst & ",2"
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                        '* Payment
                        vchtypeinst = vchtypeinst & ",19"
                    End If
                    If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                        '* Receipt
                        vchtypeinst = vchtypeinst & ",14"
                    End If

                End If

                vchtypeinst2 = " and t2.vchtype  in (" & vchtypeinst & ")"

            Else

                ' A single category yields one type, or a pair when flag "Y" is set. An unmatched
                ' category leaves vchtypeinst2 unset, and concatenating it adds no type condition
                ' to the query.
                If ReportFilters(5) = "Y" Then

                    If ReportFilters(6) = "SALE" Then
                        vchtypeinst2 = " and t2.vchtype in(3,9) "
                    ElseIf ReportFilters(6) = "PURCHASE" Then

                        vchtypeinst2 = " and t2.vchtype in(10,2)  "
                    ElseIf ReportFilters(6) = "RECEIPT" Then

                        vchtypeinst2 = " and t2.vchtype = " & CStr(14)
                    ElseIf ReportFilters(6) = "PAYMENT" Then
                        vchtypeinst2 = " and t2.vchtype = " & CStr(19)
                    End If
                Else

                    If ReportFilters(6) = "SALE" Then
                        vchtypeinst2 = " and t2.vchtype = " & CStr(9)
                    ElseIf ReportFilters(6) = "PURCHASE" Then
                        vchtypeinst2 = " and t2.vchtype = " & CStr(2)
                    ElseIf ReportFilters(6) = "RECEIPT" Then
                        vchtypeinst2 = " and t2.vchtype = " & CStr(14)
                    ElseIf ReportFilters(6) = "PAYMENT" Then
                        vchtypeinst2 = " and t2.vchtype = " & CStr(19)
                    End If


                End If
            End If

            str1 = ""
            ' The L3 query is limited to the one voucher in ReportFilters(7). It left-joins tran1
            ' and also joins the item master (m3 on mastercode1). Grouping additionally by srno
            ' and mastercode1 gives one record per item line, ordered by srno within the voucher.
            If NewMasterType = "SalemanVoucherWise_L3" Then
                str1 = str1 & " select "
                str1 = str1 & "  m1.name as salemanName,  t2." & SalemanFldsName & " as smancode" & InvoiceFldsName & ",t2.dated,t2.vchcode,t2.vchno,t2.vchtype,t2.seriescode  "
                str1 = str1 & ",m3.name as ItemName,t2.srno,t2.mastercode1"
                ' qty is the summed v145 negated. vch_type is the trimmed alias of the
                ' lowest-coded master1 entry of mastertype 21 whose v1 equals the voucher type.
                str1 = str1 & "  ,sum(t2.v145)*-1 as qty,sum(t2.v151) as amt,t1.v1 as partycode,t1.amount as billamt,m2.name as partyname,(select top 1 trim(alias) from master1 where mastertype = 21 and v1 = t2.vchtype order by code) as vch_type"
                str1 = str1 & "  from "
                str1 = str1 & "("
                str1 = str1 & "(((tran2   as t2 left join master1 as m1 on m1.code = t2." & SalemanFldsName & " ) left join tran1 as t1 on t1.vchcode = t2.vchcode) " & " left join Master1 as m2 on m2.code = t1.v1)"
                str1 = str1 & "   left join Master1 as m3 on m3.code = t2.Mastercode1)"
                ' t2.trantype = 1 for voucher and trantype = 0 for master
                str1 = str1 & " where   t2.trantype = 1 and  t2.dated Between  " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "   and   " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & vchtypeinst2 & " and t2." & SalemanFldsName & " <> 0   and t2.vchcode = " & CLng(Val(ReportFilters(7)))

                ' MasterData.MasterName2Code turns the salesman name into the code compared with
                ' the chosen salesman field.
                If (ReportFilters(1) = "ONE") Then
                    str1 = str1 & " and t2." & SalemanFldsName & " = " & MasterData.MasterName2Code(ReportFilters(2), 19, 0)
                End If

                ' Every non-aggregated selected column appears in the GROUP BY, so the sums are
                ' taken per salesman, voucher and item line.
                str1 = str1 & "  group by t2." & SalemanFldsName & ",m1.name,t2.dated,t2.vchcode,t1.vchcode,t2.vchno,t2.vchtype,t2.seriescode,t1.v1,t1.amount,m2.name"

                str1 = str1 & ",t2.srno,t2.mastercode1,m3.name"

                str1 = str1 & "  order by t2.dated,t2.vchcode,trim(t2.vchno),t2.vchtype"

                str1 = str1 & ",t2.srno"
            Else
                ' The L2 query inner-joins tran1, so tran2 lines with no matching tran1 voucher
                ' are dropped. It also applies PartyCodeFilter, which the L3 query does not.
                str1 = str1 & " select "
                str1 = str1 & "  m1.name as salemanName,  t2." & SalemanFldsName & " as smancode" & InvoiceFldsName & ",t2.dated,t2.vchcode,t2.vchno,t2.vchtype,t2.seriescode  "
                str1 = str1 & "  ,sum(t2.v145)*-1 as qty,sum(t2.v151) as amt,t1.v1 as partycode,t1.amount as billamt,m2.name as partyname,(select top 1 trim(alias) from master1 where mastertype = 21 and v1 = t2.vchtype order by code) as vch_type"
                str1 = str1 & "  from "
                str1 = str1 & "(((tran2   as t2 left join master1 as m1 on m1.code = t2." & SalemanFldsName & " ) inner join tran1 as t1 on t1.vchcode = t2.vchcode)  left join Master1 as m2 on m2.code = t1.v1)"
                str1 = str1 & " where   t2.trantype = 1 and  t2.dated Between  " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "   and   " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & vchtypeinst2 & " and t2." & SalemanFldsName & " <> 0 "

                If (ReportFilters(1) = "ONE") Then
                    str1 = str1 & " and t2." & SalemanFldsName & " = " & MasterData.MasterName2Code(ReportFilters(2), 19, 0)
                End If


                str1 = str1 & PartyCodeFilter

                ' Without srno and mastercode1 in the grouping, all lines of a voucher for one
                ' salesman collapse into a single record.
                str1 = str1 & "  group by t2." & SalemanFldsName & ",m1.name,t2.dated,t2.vchcode,t1.vchcode,t2.vchno,t2.vchtype,t2.seriescode,t1.v1,t1.amount,m2.name"


                str1 = str1 & "  order by t2.dated,t2.vchcode,trim(t2.vchno),t2.vchtype"
            End If

            ' ProgressCounter starts at 1, so the bar reads 1/N on the first record and reaches
            ' exactly 100 on the last.
            ProgressCounter = 1
            Rs = New ADODB.Recordset
            ' The recordset is consumed forward only, with MoveNext, after checking RecordCount;
            ' the progress formula needs a known RecordCount.
            Rs = QueryExecutor.RunSqlQueryReturn(str1, 1)
            cnt = 0
            i = 0
            j = 0
            k = 0

            ' BeginUpdate suspends repainting while rows are added; it is paired with EndUpdate
            ' after the loop.
            MastList.BeginUpdate()
            If Rs.RecordCount > 0 Then
                Do While Rs.EOF = False

                    ' For example, on the 3rd of 12 records the bar shows (3 / 12) * 100 = 25.
                    PrgressBar.Value = (ProgressCounter / Rs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1
                    i = 0
                    ' ExtraItem is reused for every record, so every slot is blanked first;
                    ' otherwise values from the previous row would leak into shorter rows.
                    ExtraItem(0) = ""
                    ExtraItem(1) = ""
                    ExtraItem(2) = ""
                    ExtraItem(3) = ""
                    ExtraItem(4) = ""
                    ExtraItem(5) = ""
                    ExtraItem(6) = ""
                    ExtraItem(7) = ""
                    ExtraItem(8) = ""
                    ExtraItem(9) = ""
                    ExtraItem(10) = ""

                    i = 0
                    ' Records of one voucher arrive together because the ORDER BY puts vchcode
                    ' right after dated. Only the first record of a voucher shows date, number,
                    ' type, party and bill amount. Later item lines leave these blank and start at
                    ' column 5, so the bill amount reaches the footer once per voucher.
                    If vchCodeGrp <> Rs.Fields("vchcode").Value Then
                        ExtraItem(i) = Rs.Fields("Dated").Value
                        i = i + 1
                        ExtraItem(i) = Trim(Rs.Fields("Vchno").Value)
                        i = i + 1
                        ExtraItem(i) = Trim(Rs.Fields("vch_type").Value)
                        i = i + 1
                        ExtraItem(i) = Trim(Rs.Fields("PartyName").Value)
                        i = i + 1
                        ' Bill amounts of types 3 and 10 are sign-flipped for display and totals;
                        ' for example, a stored -500 shows as 500.
                        If Rs.Fields("vchtype").Value = 3 Or Rs.Fields("vchtype").Value = 10 Then
                            ExtraItem(i) = FormatAmount(Rs.Fields("Billamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer slot counts as 0. Totals are stored as formatted
                            ' strings and reparsed with CDbl on every record, so each running
                            ' total is rounded to the currency decimals at every step.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("Billamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            ExtraItem(i) = FormatAmount(Rs.Fields("Billamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                            Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("Billamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        i = i + 1

                    Else

                        ExtraItem(0) = ""
                        ExtraItem(1) = ""
                        ExtraItem(2) = ""
                        ExtraItem(3) = ""
                        ExtraItem(4) = ""
                        i = 5

                    End If
                    ' The item name occupies column 5 only in L3, pushing the following values one
                    ' slot right.
                    If (NewMasterType = "SalemanVoucherWise_L3") Then
                        ExtraItem(i) = Trim(Rs.Fields("ItemName").Value)
                        i = i + 1
                    End If


                    ' The query already negated qty, so types 10 and 2 flip it back. A purchase
                    ' (type 2) with raw v145 sum 4 arrives as -4 and shows as 4. A sale (type 9)
                    ' with raw sum -4 arrives as 4 and shows as 4.
                    If Rs.Fields("vchtype").Value = 10 Or Rs.Fields("vchtype").Value = 2 Then
                        ExtraItem(i) = FormatFromQtyDecimal(Rs.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = FormatFromQtyDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("qty").Value) * -1, InventorySettings.QtyDecimal)
                        i = i + 1
                    Else
                        ExtraItem(i) = FormatFromQtyDecimal(Rs.Fields("qty").Value, InventorySettings.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = FormatFromQtyDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("qty").Value), InventorySettings.QtyDecimal)
                        i = i + 1
                    End If
                    ' Amounts follow the same sign rule as the bill amount: types 3 and 10 are
                    ' negated and everything else is shown as summed.
                    If Rs.Fields("vchtype").Value = 3 Or Rs.Fields("vchtype").Value = 10 Then
                        ExtraItem(i) = FormatAmount(Rs.Fields("amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("amt").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    Else
                        ExtraItem(i) = FormatAmount(Rs.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                    ' The L3 commission column (cumm) is shown as is and never added to a footer
                    ' total.
                    If NewMasterType = "SalemanVoucherWise_L3" Then
                        ExtraItem(i) = FormatAmount(Rs.Fields("cumm").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                    ' Commission amount uses the same 3/10 sign flip, and its footer slot is the
                    ' last column for either level.
                    If Rs.Fields("vchtype").Value = 3 Or Rs.Fields("vchtype").Value = 10 Then
                        ExtraItem(i) = FormatAmount(Rs.Fields("cummAmt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("cummAmt").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    Else
                        ExtraItem(i) = FormatAmount(Rs.Fields("cummAmt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = CStr(0)
                        Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(Rs.Fields("cummAmt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1
                    End If
                    ' Remembered only after the row is built, so the comparison above always looks
                    ' at the previous record's voucher.
                    vchCodeGrp = Rs.Fields("vchcode").Value
                    ListItem = New System.Windows.Forms.ListViewItem(ExtraItem)
                    ' An L2 row Tag starts with the L3 report name, followed by the seven filters,
                    ' the voucher code and I_L3_Check, separated by semicolons.
                    If NewMasterType = "SalemanVoucherWise_L2" Then

                        ListItem.Tag = "SalemanVoucherWise_L3" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & Rs.Fields("vchcode").Value & ";" & I_L3_Check & ";"
                    Else
                        ' An L3 row Tag carries only vchcode, vchtype and seriescode,
                        ' semicolon-separated.
                        ListItem.Tag = Rs.Fields("vchcode").Value & ";" & Rs.Fields("vchtype").Value & ";" & Rs.Fields("seriescode").Value & ";"
                    End If
                    MastList.Items.Add(ListItem)
                    Rs.MoveNext()
                Loop
            End If
            MastList.EndUpdate()
            ' Same flag reset and progress-bar hide as the short path, so both outcomes leave
            ' ReportOptions in the same state.
            ReportOptions.tmpentercnt = True : ReportOptions.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()


        End If
    End Sub

End Class
