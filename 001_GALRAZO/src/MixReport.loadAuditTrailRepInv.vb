' Fills a ListView with an inventory audit trail: one row per logged voucher action, or one row
' per stock item line when item detail is requested. The caller's ReportFilters list drives
' everything. Its date range, action kind, voucher type, user and item-detail flag choose both the
' columns and the WHERE clause of a query on CheckList, and in item mode a second query on tran2
' runs once per voucher. ReportReload is passed by reference and set to True after a build, so a
' later call with the refresh box checked only stops the run and hides the progress bar instead of
' rebuilding. The row loop yields to the UI with DoEvents, stops once AppGlobals.reportAbort is
' True, and both paths end by setting that flag and AppGlobals.tmpentercnt to True.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 is compared with "ALL", 1 holds the user name, 2 the
    ''' action kind, 3 and 4 the from and to dates, 5 the "Y" item-detail flag and 6 the voucher
    ''' type name.
    ''' </summary>
    Public Sub loadAuditTrailRepInv(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const CompYearDateType As String = CompanyDateTypeAD
        Dim _Common As GALRAZO.MasterService = AppGlobals.MasterData
        Dim _ExeNew As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim _StockSetting As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim counter As Long
        ' Both conditions are evaluated, since And does not short-circuit. This branch leaves the
        ' list as it is and repeats the same closing steps that run after End If.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before building so the caller, which holds this flag by reference, sees that a
            ' report has been loaded.
            ReportReload = True
            Dim Field() As String
            LableHading.Text = "Audit Trail Inventory"
            Dim itmList1 As System.Windows.Forms.ListViewItem
            ' Items and columns are cleared first so that a repeat build does not append to the
            ' previous report.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            fillHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Computer Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Series", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 200, HorizontalAlignment.Left)
            ' With item detail five item columns sit between Party and the amounts, which puts the
            ' two amount columns at index 14 and 15. Without it they are at 9 and 10, and the
            ' Field array is filled to match each layout below.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Amount", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Org. Vch. Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Final Vch. Amt.", 120, HorizontalAlignment.Right)
            'Header Calculation
            If AppGlobals.Comp_CompanyDateType = CompYearDateType Then
                Lbl_Header2.Text = "From : " + CStr(GetNepDateFormat(CDate(ReportFilters(3)))) + " To : " + CStr(GetNepDateFormat(CDate(ReportFilters(4))))

            Else
                Lbl_Header2.Text = "From : " + CStr(Format(CDate(ReportFilters(3)), "dd-MM-yyyy")) + " To : " + CStr(Format(CDate(ReportFilters(4)), "dd-MM-yyyy"))

            End If
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' This gives indexes 0 to 20, and only 0 to 15 ever get values. The whole array
            ' becomes one ListViewItem, with the first element as item text and the rest as
            ' subitems.
            ReDim Field(20)

            ' Called only after every column for the chosen layout has been added.
            Call fndColWidth("AuditTrailRepInv", MastList)
            Dim ii As Integer
            ii = 0
            Dim searchstring As String
            ' Each scalar subquery looks up tran1 by the logged vchcode to get the series code,
            ' the party name via tran1.v1, the series name via seriescode and the original amount.
            ' Each one needs tran1 to hold at most one row per vchcode.
            searchstring = "select vchcode,vchno,vchdate,method,entrydate,username,computername,vchamount,tranMastType, (select seriescode from tran1 where tran1.vchcode=CheckList.vchcode) as scode,"
            searchstring = searchstring & " (select name from master1 as m where m.code in(select v1 from tran1 where tran1.vchcode=CheckList.vchcode)) as pname, "
            searchstring = searchstring & " (select name from master1 as m where m.code in(select seriescode from tran1 where tran1.vchcode=CheckList.vchcode)) as series, "
            searchstring = searchstring & " (select amount from tran1 as m where m.vchcode=CheckList.vchcode) as orgamt from CheckList "

            ' type=2 limits the log to these entries, and both dates are inclusive bounds on
            ' entrydate1.
            searchstring = searchstring & " where type=2 and entrydate1>=" & FormatSqlDate(CDate(ReportFilters(3)), 0, False) & " and  entrydate1<=" & FormatSqlDate(CDate(ReportFilters(4)), 0, False) & ""
            ' Filter names map to method codes 1 to 5, the same codes the row loop decodes into
            ' action text. Any other value adds no method condition.
            If ReportFilters(2) = "Added Entries" Then
                searchstring = searchstring & " and method=1 "
            ElseIf ReportFilters(2) = "Modified Entries" Then
                searchstring = searchstring & " and method=2 "
            ElseIf ReportFilters(2) = "Regenerated Entries" Then
                searchstring = searchstring & " and method=3 "
            ElseIf ReportFilters(2) = "Deleted Entries" Then
                searchstring = searchstring & " and method=4 "
            ElseIf ReportFilters(2) = "Canceled Entries" Then
                searchstring = searchstring & " and method=5 "
            Else
                searchstring = searchstring & " "
            End If
            ' A name not listed here adds no voucher type condition, so every logged type shows.
            ' "All Vouchers" limits the query to a fixed list of type codes.
            If ReportFilters(6) = "Sale Quotation" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Sale_Quotation & ""
            ElseIf ReportFilters(6) = "Sale Order" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Sales_Order & ""
            ElseIf ReportFilters(6) = "Sales" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Sales & ""
            ElseIf ReportFilters(6) = "Sales Return" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Sales_Return & ""
            ElseIf ReportFilters(6) = "Purchase Quotation" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Purchase_Quotation & ""
            ElseIf ReportFilters(6) = "Purchase Order" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Purchase_Order & ""
            ElseIf ReportFilters(6) = "Purchase" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Purchase & ""
            ElseIf ReportFilters(6) = "Purchase Return" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Purchase_Return & ""
            ElseIf ReportFilters(6) = "Delivery Note" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Delivery_Note & ""
            ElseIf ReportFilters(6) = "Material Receipt Note" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Material_Receipt & ""
            ElseIf ReportFilters(6) = "Stock Transfer" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Stock_Transfer & ""
            ElseIf ReportFilters(6) = "Stock Journal" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.StockJournal & ""
            ElseIf ReportFilters(6) = "Production" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Production & ""
            ElseIf ReportFilters(6) = "Indent" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Indent & ""
            ElseIf ReportFilters(6) = "Work Order" Then
                searchstring = searchstring & " and tranmasttype= " & Vchtype.Work_Order & ""
            ElseIf ReportFilters(6) = "All Vouchers" Then
                searchstring = searchstring & " and tranmasttype in (26,12,9,3,27,13,2,10,11,4,5,8,6,31,30) "
            End If

            ' ReportFilters(0) decides whether to filter by user, but the name itself comes from
            ' ReportFilters(1). Single quotes are doubled, so ab'c becomes ab''c inside the SQL
            ' literal.
            If ReportFilters(0) = "ALL" Then
                searchstring = searchstring & " "
            Else
                searchstring = searchstring & " and username='" & Replace(CStr(ReportFilters(1)), "'", "''") & "'"
            End If
            Dim rs As ADODB.Recordset
            rs = New ADODB.Recordset
            rs = _ExeNew.RunSqlQueryReturn(searchstring, 1)

            ' Because counter starts at 1, three records drive the bar through 33, 67 and 100.
            ' Each value is counter/RecordCount*100 converted to the integer Value.
            counter = 1

            Do While Not (rs.EOF)
                ' DoEvents lets pending UI events run, so a handler that sets
                ' AppGlobals.reportAbort stops the loop before the next row.
                System.Windows.Forms.Application.DoEvents()
                If AppGlobals.reportAbort Then
                    Exit Do
                End If
                PrgressBar.Value = counter / rs.RecordCount * 100
                counter = counter + 1
                ' The array is shared by every row, so it is blanked per voucher to keep values
                ' from the previous one out.
                Field(0) = "" : Field(1) = "" : Field(2) = "" : Field(3) = "" : Field(4) = "" : Field(5) = ""
                Field(6) = "" : Field(7) = "" : Field(8) = "" : Field(9) = "" : Field(10) = "" : Field(11) = ""
                Field(12) = "" : Field(13) = "" : Field(14) = "" : Field(15) = "" : Field(16) = "" : Field(17) = "" : Field(18) = ""
                Field(0) = rs.Fields("computername").Value
                Field(1) = rs.Fields("username").Value
                Field(2) = rs.Fields("entrydate").Value
                ' Codes 1 to 5 become Add, Modify, Regenerate, Delete and Cancel. Any other code
                ' leaves Action blank.
                If rs.Fields("method").Value = 1 Then
                    Field(3) = "Add"
                ElseIf rs.Fields("method").Value = 2 Then
                    Field(3) = "Modify"
                ElseIf rs.Fields("method").Value = 3 Then
                    Field(3) = "Regenerate"
                ElseIf rs.Fields("method").Value = 4 Then
                    Field(3) = "Delete"
                ElseIf rs.Fields("method").Value = 5 Then
                    Field(3) = "Cancel"
                End If

                ' _Common turns the numeric voucher type into the short name shown in the Type
                ' column.
                Field(4) = _Common.Vchtype2ShortName(rs.Fields("tranMastType").Value)



                If (IsDBNull(rs.Fields("series").Value)) Then
                    Field(5) = ""
                Else
                    Field(5) = rs.Fields("series").Value
                End If

                If (IsDBNull(rs.Fields("vchno").Value)) Then
                    Field(6) = ""
                Else
                    Field(6) = Trim(rs.Fields("vchno").Value)
                End If


                ' The voucher date uses the same date-type choice as the header.
                If AppGlobals.Comp_CompanyDateType = CompYearDateType Then
                    Field(7) = GetNepDateFormat(CDate(rs.Fields("vchdate").Value))
                Else
                    Field(7) = Format(rs.Fields("vchdate").Value, "dd-MM-yyyy")
                End If
                If (IsDBNull(rs.Fields("pname").Value)) Then
                    Field(8) = ""
                Else
                    Field(8) = rs.Fields("pname").Value
                End If
                ' ii counts item rows within this voucher. A value of 1 marks the first row, which
                ' keeps the voucher columns and carries the amounts.
                ii = 1

                If ReportFilters(5) = "Y" Then
                    Dim rsRepStk As ADODB.Recordset
                    Dim rate As String
                    Dim itmsqL As String
                    ' Reads the trantype=1 rows of tran2 for this voucher, taking v145 as quantity
                    ' and v151 as item amount, with unit and item names resolved through master1.
                    ' A voucher with no such rows adds no list row at all in item mode.
                    itmsqL = " select v4, v145 as qty, v151 as iamt, (select name from master1 as m where m.code=tran2.v4 ) as unit, (select name from master1 as m where m.code=tran2.mastercode1) as iname from tran2 where trantype=1 and vchcode= " & rs.Fields("vchcode").Value & " "
                    rsRepStk = New ADODB.Recordset
                    rsRepStk = _ExeNew.RunSqlQueryReturn(itmsqL, 1)

                    Do While Not (rsRepStk.EOF)
                        ' Later item rows blank voucher columns 0 to 8 and both amount columns, so
                        ' a voucher's details and totals appear only on its first item row.
                        If (ii > 1) Then
                            rate = rsRepStk.Fields("iamt").Value / rsRepStk.Fields("qty").Value
                            rate = rsRepStk.Fields("iamt").Value / rsRepStk.Fields("qty").Value
                            Field(0) = ""
                            Field(1) = ""
                            Field(2) = ""
                            Field(3) = ""
                            Field(4) = ""
                            Field(5) = ""
                            Field(6) = ""
                            Field(7) = ""
                            Field(8) = ""

                            Field(9) = rsRepStk.Fields("iname").Value
                            Field(10) = ConvDecimal(CDbl(rsRepStk.Fields("qty").Value), _StockSetting.QtyDecimal)
                            Field(11) = rsRepStk.Fields("unit").Value

                            Field(12) = ConvDecimal(CDbl(rate), 2)
                            Field(13) = ConvDecimal(CDbl(rsRepStk.Fields("iamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            Field(14) = ""
                            Field(15) = ""

                        Else
                            ' The rate is item amount divided by quantity: 250 over 4 gives 62.5.
                            ' It is held in the String rate, converted back with CDbl and passed
                            ' to ConvDecimal with 2 places.
                            rate = rsRepStk.Fields("iamt").Value / rsRepStk.Fields("qty").Value
                            Field(9) = rsRepStk.Fields("iname").Value
                            Field(10) = ConvDecimal(CDbl(rsRepStk.Fields("qty").Value), _StockSetting.QtyDecimal)
                            Field(11) = rsRepStk.Fields("unit").Value
                            Field(12) = ConvDecimal(CDbl(rate), 2)
                            Field(13) = ConvDecimal(CDbl(rsRepStk.Fields("iamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            ' orgamt is null when its subquery finds no tran1 row, and the column
                            ' is then left blank.
                            If (IsDBNull(rs.Fields("orgamt").Value)) Then
                                Field(14) = ""
                            Else
                                Field(14) = ConvDecimal(CDbl(rs.Fields("orgamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            Field(15) = ConvDecimal(CDbl(rs.Fields("vchamount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        ii = ii + 1
                        ' The item copies the current Field values, so Field can be overwritten
                        ' for the next row.
                        itmList1 = New System.Windows.Forms.ListViewItem(Field)
                        ' Only Add rows get a Tag, in the form vchcode;scode;tranMastType; with a
                        ' trailing semicolon, such as 105;7;9; for those values. All other rows
                        ' keep no Tag.
                        If rs.Fields("method").Value = 1 Then
                            itmList1.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("scode").Value & ";" & rs.Fields("tranMastType").Value & ";"
                        End If
                        MastList.Items.Add(itmList1)
                        rsRepStk.MoveNext()
                    Loop
                End If
                ' In summary mode each voucher gives exactly one row, with the original and final
                ' amounts in columns 9 and 10.
                If ReportFilters(5) <> "Y" Then

                    If (IsDBNull(rs.Fields("orgamt").Value)) Then
                        Field(9) = ""
                    Else
                        Field(9) = ConvDecimal(CDbl(rs.Fields("orgamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    Field(10) = ConvDecimal(CDbl(rs.Fields("vchamount").Value), DefaultInfoSettings.CurrencyDecimalPlace)

                    itmList1 = New System.Windows.Forms.ListViewItem(Field)
                    If rs.Fields("method").Value = 1 Then
                        itmList1.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("scode").Value & ";" & rs.Fields("tranMastType").Value & ";"
                    End If
                    MastList.Items.Add(itmList1)
                End If

                ' Moves to the next logged action. Without this call the loop would never reach
                ' EOF.
                rs.MoveNext()
            Loop

        End If
        ' These closing steps run after either branch: both flags end up True and the progress bar
        ' is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
