' Builds a salesman-wise commission report in a ListView. It reads filter values from
' ReportFilters by position, adds the columns for the chosen voucher kind and writes the header
' labels. It then composes one SQL statement that unions a per-voucher subquery for each selected
' salesman slot and sums the results per salesman. Rows come back ordered by slot and name, and a
' blue caption row is inserted each time the slot changes. ReportReload is set at the start of a
' load, so a later call while RefreshReport is checked returns at once without querying.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by index: 0 is the salesman scope (ALL, GROUP or ONE), 1 the group or
    ''' salesman name, 2 and 3 the from and to dates, 4 a Y switch that adds extra voucher types, 7
    ''' the voucher kind (SALE, PURCHASE, RECEIPT, PAYMENT or ALL) and 8 the salesman slot filter.
    ''' The list must hold at least nine entries, or reading Item(8) throws.
    ''' </summary>
    Public Sub LoadSalemanVoucherWise_new(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ListCol() As String
        Dim Row As System.Windows.Forms.ListViewItem
        Dim adoRs As ADODB.Recordset
        Dim boolSaleman1 As Boolean
        Dim boolSaleman2 As Boolean
        Dim boolSaleman3 As Boolean
        Dim strSQL As String
        Dim strPartialSQl As String
        Dim slmancode As Integer
        Dim SalemanSale1 As Double
        Dim SalemanSale2 As Double
        Dim SalemanSale3 As Double
        Dim colcount As Integer
        Dim strpartyfilter As String
        Dim lngpartycode As Long
        Dim strParty As String
        Dim saleman As String

        Dim boolComm1 As Boolean, boolComm2 As Boolean, boolComm3 As Boolean
        Dim strVchType As String


        ' Both conditions must hold to skip the load. With RefreshReport unchecked the report is
        ' rebuilt whatever ReportReload holds.
        If RefreshReport.Checked = True And ReportReload = True Then

            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Setting the flag here, before any work, is what sends the next call through the
            ' early return above while RefreshReport stays checked.
            ReportReload = True
            LableHading.Text = "Salesman Wise"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            boolSaleman1 = False
            boolSaleman2 = False
            boolSaleman3 = False

            strPartialSQl = "117"

            ' Under ALL, the slots switched on follow NumberOfSaleman: 1 turns on slot 1, 2 turns
            ' on slots 1 and 2, and 3 turns on all three. Any other count leaves every slot off,
            ' so only the placeholder branch of the query runs and the list stays empty.
            If ReportFilters.Item(8) = "ALL" Then '' Salemanfilter
                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                    boolSaleman1 = True
                    strPartialSQl = "117"
                End If

                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                    boolSaleman1 = True
                    boolSaleman2 = True
                    strPartialSQl = "117,118"
                End If

                If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                    boolSaleman1 = True
                    boolSaleman2 = True
                    boolSaleman3 = True
                    strPartialSQl = "117,118,119"
                End If
            ElseIf ReportFilters.Item(8) = "SaleMan 1" Then
                ' A named slot enables just that one subquery below. A value that matches none of
                ' these leaves all three slots off, and the report comes back empty.
                boolSaleman1 = True
                strPartialSQl = "117"
            ElseIf ReportFilters.Item(8) = "SaleMan 2" Then
                boolSaleman2 = True
                strPartialSQl = "117,118"
            ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
                boolSaleman3 = True
                strPartialSQl = "117,118,119"
            End If

            ' The first column holds the salesman name on data rows and the slot caption on group
            ' rows.
            MastList.Columns.Add("Saleman Name", 100, HorizontalAlignment.Center)

            ' Each single kind gets one amount column and one commission column. This matches the
            ' two values the fill loop writes per row for that kind.
            If ReportFilters.Item(7) = "SALE" Then
                MastList.Columns.Add("Salesman Sale Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                MastList.Columns.Add("Salesman Purchase Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                MastList.Columns.Add("Salesman Receipt Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                MastList.Columns.Add("Salesman Payment Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
            Else
                ' Every other value, ALL included, gets all eight amount and commission columns.
                ' The fill loop writes those values only for ALL, so any other unmatched value
                ' leaves these columns blank.
                MastList.Columns.Add("Salesman Sale Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. On Sale", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Salesman Purc. Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. On Purc.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Salesman Receipt Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. On Receipt", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Salesman Payment Amount", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Comm. On Payment", 150, HorizontalAlignment.Right)
            End If

            boolComm1 = False
            boolComm2 = False
            boolComm3 = False

            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp1 = "Voucher Level" Then
                boolComm1 = True
            End If
            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp2 = "Voucher Level" Then
                boolComm2 = True
            End If
            If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.CommissionApp3 = "Voucher Level" Then
                boolComm3 = True
            End If

            SalemanSale1 = 0
            SalemanSale2 = 0
            SalemanSale3 = 0
            ' Indexes 0 to 10 cover the widest row, which is the name plus eight values when item
            ' 7 is ALL.
            ReDim ListCol(10)

            StockValuationReport.InitialiseReportLayout("SalemanVoucherWise", MastList)
            StockValuationReport.ReportGridColorDimensions(MastList)

            ' Details view is what makes the columns added above visible.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            '''''''''''''''''''''''''''''''' Filter Condtions
            If ReportFilters.Item(0) = "ALL" Then
                ' Only ONE narrows the query below. GROUP changes this header text and does not
                ' filter the rows.
                Lbl_Header4.Text = "Salesman Name : All Salesman "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "Salesman Group :  " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = "Salesman Name  :  " & ReportFilters.Item(1)
            End If

            ' When the company date type matches DateFormatTag, both dates are shown through
            ' AD2BS. Otherwise they are printed as dd-MM-yyyy.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header5.Text = "From : " & AD2BS(CDate(ReportFilters.Item(2))) & " To : " & AD2BS(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If



            strpartyfilter = 0
            lngpartycode = -99999999999999

            saleman = ""
            ' The list starts with -1 so the IN clause stays well formed even when none of the
            ' four settings is on. In that case it reads ' and t2.vchtype in (-1)'.
            strParty = "-1"
            ' Under ALL, the voucher types come from the salesman settings rather than from the
            ' filter. For example, with SMSale and SMReceipt on and item 4 = Y, the clause is '
            ' and t2.vchtype in (-1,9,3,14)'.
            If ReportFilters.Item(7) = "ALL" Then
                ' Y adds 3 next to 9 and 10 next to 2. Receipt 14 and payment 19 are the same
                ' either way.
                If ReportFilters.Item(4) = "Y" Then
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                        strParty &= ",9,3"
                    End If
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                        strParty &= ",2,10"
                    End If
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                        strParty &= ",19"
                    End If
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                        strParty &= ",14"
                    End If
                Else
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                        strParty &= ",9"
                    End If
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                        strParty &= ",2"
                    End If
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                        strParty &= ",19"
                    End If
                    If AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                        strParty &= ",14"
                    End If
                End If
                strVchType = " and t2.vchtype  in (" & strParty & ")"
            Else

                ' For a single kind, item 4 works the same way: Y widens SALE to 3 and 9 and
                ' PURCHASE to 10 and 2. A kind outside these four leaves strVchType as Nothing,
                ' which concatenates as an empty string, so no voucher-type condition is added.
                If ReportFilters.Item(4) = "Y" Then

                    If ReportFilters.Item(7) = "SALE" Then
                        strVchType = " and t2.vchtype in(3,9) "
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        strVchType = " and t2.vchtype in(10,2)  "
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        strVchType = " and t2.vchtype = " + CStr(14)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        strVchType = " and t2.vchtype = " + CStr(19)
                    End If
                Else
                    If ReportFilters.Item(7) = "SALE" Then
                        strVchType = " and t2.vchtype = " + CStr(9)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        strVchType = " and t2.vchtype = " + CStr(2)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        strVchType = " and t2.vchtype = " + CStr(14)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        strVchType = " and t2.vchtype = " + CStr(19)
                    End If
                End If
            End If


            strSQL = ""
            ' The outer query sums the per-voucher rows of the inner union into one row per slot,
            ' name and salesman code.
            strSQL = " select "
            strSQL = strSQL & " saleman, salemanName, smancode"
            strSQL = strSQL & ",sum(slcom) as salecom,sum(slamt) as saleamt,sum(prcom) as purcom,sum(pramt) as puramt,sum(rscom) as rescom,sum(rsamt) as resamt,sum(pycom) as paycom,sum(pyamt) as payamt "
            strSQL = strSQL & " from  ("
            ' This placeholder branch gives the union a first member even when no slot is enabled,
            ' so the statement is always complete. Its rows all carry saleman 0, collapse to one
            ' row under UNION and are dropped by the outer 'saleman <> 0'.
            strSQL = strSQL & " select 0 as saleman,'' as salemanName,  0  as smancode,0 as vchcode,0 as vchtype ,0 as slcom ,0  as prcom ,0 as rscom ,0  as pycom,0 as slamt ,0  as pramt,0 as rsamt ,0  as pyamt from tran2 as t2 "

            ' The three slot branches share one shape over different columns. Slot 1 reads code
            ' v84 and commission v93, slot 2 reads v85 and v94, and slot 3 reads v86 and v95. The
            ' amount v151 is shared by all three.
            If boolSaleman1 = True Then
                strSQL = strSQL & " union "
                strSQL = strSQL & " select "
                strSQL = strSQL & " 1 as saleman,m1.name as salemanName,  t2.v84 as smancode,t2.vchcode,t2.vchtype  "
                ' Grouping by vchcode and vchtype makes each branch row one voucher for one
                ' salesman. Each iif then tests a single vchtype and puts that voucher's sums into
                ' exactly one kind. For example, a type 14 voucher fills rscom and rsamt and
                ' leaves the other six at 0.
                strSQL = strSQL & ",iif(t2.vchtype in (3,9),sum(t2.v93),0) as slcom,iif(t2.vchtype in (2,10),sum(t2.v93),0) as prcom,iif(t2.vchtype in (14),sum(t2.v93),0) as rscom,iif(t2.vchtype in (19),sum(t2.v93),0) as pycom"
                strSQL = strSQL & ",iif(t2.vchtype in (3,9),sum(t2.v151),0) as slamt,iif(t2.vchtype in (2,10),sum(t2.v151),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
                ' The join supplies the salesman name from master1, matched on this slot's code
                ' column.
                strSQL = strSQL & " from tran2   as t2 left join master1 as m1 on m1.code = t2.v84"
                ' Only trantype 1 lines inside the inclusive date range and of the chosen voucher
                ' types count. Lines with code 0 in this slot are skipped.
                strSQL = strSQL & " where   t2.trantype = 1 and  t2.dated Between  " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "   and   " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & strVchType & " and t2.v84 <> 0 "
                ' For ONE, the salesman name is turned into its master code and compared with this
                ' slot's column. The same person is therefore matched in whichever slot a voucher
                ' holds them.
                If ReportFilters.Item(0) = "ONE" Then
                    strSQL = strSQL & " and t2.v84 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                End If
                strSQL = strSQL & "  group by t2.v84,m1.name,t2.vchcode,t2.vchtype  "
            End If
            ' Same shape as slot 1, with v85 as the salesman code and v94 as the commission.
            If boolSaleman2 = True Then
                strSQL = strSQL & " union"
                strSQL = strSQL & " select "
                strSQL = strSQL & " 2 as saleman,m1.name as salemanName,   t2.v85 as smancode,t2.vchcode,t2.vchtype  "
                strSQL = strSQL & ",iif(t2.vchtype in (3,9),sum(t2.v94),0) as slcom,iif(t2.vchtype in (2,10),sum(t2.v94),0) as prcom,iif(t2.vchtype in (14),sum(t2.v94),0) as rscom,iif(t2.vchtype in (19),sum(t2.v94),0) as pycom"
                strSQL = strSQL & ",iif(t2.vchtype in (3,9),sum(t2.v151),0) as slamt,iif(t2.vchtype in (2,10),sum(t2.v151),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
                strSQL = strSQL & " from tran2   as t2 left join master1 as m1 on m1.code = t2.v85"
                strSQL = strSQL & " where   t2.trantype = 1 and  t2.dated Between  " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "   and   " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & strVchType & " and t2.v85 <> 0 "
                If ReportFilters.Item(0) = "ONE" Then
                    strSQL = strSQL & " and t2.v85 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                End If
                strSQL = strSQL & "    group by   t2.v85,m1.name,t2.vchcode,t2.vchtype  "
            End If
            ' Same shape as slot 1, with v86 as the salesman code and v95 as the commission.
            If boolSaleman3 = True Then
                strSQL = strSQL & " union "
                strSQL = strSQL & " select "
                strSQL = strSQL & " 3 as saleman,m1.name as salemanName,   t2.v86 as smancode,t2.vchcode,t2.vchtype "
                strSQL = strSQL & ",iif(t2.vchtype in (3,9),sum(t2.v95),0) as slcom,iif(t2.vchtype in (2,10),sum(t2.v95),0) as prcom,iif(t2.vchtype in (14),sum(t2.v95),0) as rscom,iif(t2.vchtype in (19),sum(t2.v95),0) as pycom"
                strSQL = strSQL & ",iif(t2.vchtype in (3,9),sum(t2.v151),0) as slamt,iif(t2.vchtype in (2,10),sum(t2.v151),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
                strSQL = strSQL & " from tran2   as t2 left join master1 as m1 on m1.code = t2.v86"
                strSQL = strSQL & " where  t2.trantype = 1 and  t2.dated Between   " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "  and   " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & strVchType & " and t2.v86<> 0 "
                If ReportFilters.Item(0) = "ONE" Then
                    strSQL = strSQL & " and t2.v86 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                End If
                strSQL = strSQL & "   group by  t2.v86,m1.name,t2.vchcode,t2.vchtype  "
            End If
            ' The fill loop relies on this ordering by slot first to insert one caption row per
            ' slot. A salesman found in two slots appears once under each slot.
            strSQL = strSQL & " ) as vv where saleman <> 0 group by saleman,salemanName,smancode order by saleman,salemanName"

            adoRs = New ADODB.Recordset
            adoRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSQL, 1)
            Try
            slmancode = 0
            colcount = 0
            ' The loop runs only when RecordCount is positive. The Finally below closes the
            ' recordset whether or not the loop throws.
            If adoRs.RecordCount > 0 Then
                While adoRs.EOF = False
                    ' The percentage is taken before the counter is incremented. With four records
                    ' and a counter starting at 0, the bar shows 0, 25, 50 and 75.
                    PrgressBar.Value = CInt((ProgressCounter / adoRs.RecordCount) * 100)
                    ProgressCounter = ProgressCounter + 1
                    colcount = 0

                    ' Every slot is blanked for each row. A caption row then carries only its
                    ' caption, and no value from the previous row survives into a narrower row.
                    ListCol(0) = ""
                    ListCol(1) = ""
                    ListCol(2) = ""
                    ListCol(3) = ""
                    ListCol(4) = ""
                    ListCol(5) = ""
                    ListCol(6) = ""
                    ListCol(7) = ""
                    ListCol(8) = ""
                    ListCol(9) = ""
                    ListCol(10) = ""

                    ' slmancode holds the slot of the previous row and starts at 0, so the first
                    ' row always opens a group. For example, slots 1, 1, 2 produce caption
                    ' Saleman1, two rows, caption Saleman2, one row.
                    If slmancode <> adoRs.Fields("saleman").Value Then
                        If adoRs.Fields("saleman").Value = 1 Then
                            ListCol(colcount) = "Saleman1"
                        ElseIf adoRs.Fields("saleman").Value = 2 Then
                            ListCol(colcount) = "Saleman2"
                        ElseIf adoRs.Fields("saleman").Value = 3 Then
                            ListCol(colcount) = "Saleman3"
                        End If
                        ' The caption row is added before the data row while colcount is still 0.
                        ' The name written next then overwrites the caption in the reused array.
                        Row = New ListViewItem(ListCol)
                        Row.ForeColor = Color.Blue
                        MastList.Items.Add(Row)
                    End If

                    ListCol(colcount) = adoRs.Fields("salemanName").Value
                    colcount = colcount + 1


                    ' Values go in the same order as the columns added above: amount then
                    ' commission, for sale, purchase, receipt and payment in turn.
                    If ReportFilters.Item(7) = "ALL" Then
                        ListCol(colcount) = CStr(adoRs.Fields("saleamt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("salecom").Value)
                        colcount = colcount + 1

                        ListCol(colcount) = CStr(adoRs.Fields("puramt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("purcom").Value)
                        colcount = colcount + 1

                        ListCol(colcount) = CStr(adoRs.Fields("resamt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("rescom").Value)
                        colcount = colcount + 1

                        ListCol(colcount) = CStr(adoRs.Fields("payamt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("paycom").Value)
                        colcount = colcount + 1

                    ElseIf ReportFilters.Item(7) = "SALE" Then
                        ListCol(colcount) = CStr(adoRs.Fields("saleamt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("salecom").Value)
                        colcount = colcount + 1
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then

                        ListCol(colcount) = CStr(adoRs.Fields("puramt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("purcom").Value)
                        colcount = colcount + 1

                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then


                        ListCol(colcount) = CStr(adoRs.Fields("resamt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("rescom").Value)
                        colcount = colcount + 1

                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        ListCol(colcount) = CStr(adoRs.Fields("payamt").Value)
                        colcount = colcount + 1
                        ListCol(colcount) = CStr(adoRs.Fields("paycom").Value)
                        colcount = colcount + 1
                    End If

                    ' Remembering the slot here lets the next iteration tell whether it starts a
                    ' new group.
                    slmancode = adoRs.Fields("saleman").Value
                    Row = New ListViewItem(ListCol)
                    MastList.Items.Add(Row)

                    adoRs.MoveNext()
                End While
            End If
            Finally
                ' Close is called only when the open bit of State is set, so a recordset that
                ' never opened is left alone.
                If adoRs IsNot Nothing AndAlso (adoRs.State And ADODB.ObjectStateEnum.adStateOpen) <> 0 Then adoRs.Close()
            End Try

            ' These are the same closing steps as the early-exit path at the top. Callers see the
            ' same option flags and a hidden progress bar after either path.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

End Class
