' Builds a bin-wise stock ledger for one item into a ListView, or, when a refresh is requested
' while ReportReload is already True, loads nothing and just resets the shared flags. Otherwise it
' lays out columns from the ReportFilters flags, writes the header labels, runs one SQL query over
' MasterBinItem and walks the rows in date and voucher order. For each row it keeps running
' quantity and value balances and adds to per-column footer totals. Opening rows (VchType 0) feed
' the balances and the opening-stock header but are not listed. AppGlobals.reportAbort is checked
' before each row, and both global flags are set True on every exit path.
Imports ADODB
Imports BLL
Imports BLL.FIFO

Partial Public Class InvRepModule
#Region "Public Sub"

    ''' <summary>
    ''' ReportFilters is read by position: 1 report date, 2 item name, 3 bin scope, 4 and 5 group
    ''' and bin names, 7 to 9 the Main/Alt/Sub quantity flags, 10 the amount flag.
    ''' Throw_Total_Footer is indexed by the same column positions as each row's cells. ReportReload
    ''' is passed ByRef, so setting it to True here is seen by the caller.
    ''' </summary>
    Public Sub loadStockLedgerBinWiseItem(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                             ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                                 ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label,
                                 ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                                 ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label,
                                 ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                                 ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                                 ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based row count used only to drive the progress bar.
        Dim counter As Long
        ' vchtype=Mru is not excluded because mru has branch transfer
        Dim rs As ADODB.Recordset = Nothing

        Dim strname As String
        ' Takes the unit name from an opening row whose unit is not Null; it stays Nothing if
        ' there is none, and the header then shows empty brackets.
        Dim Unit As Object

        ' for calculating closing balance
        Dim Qty2 As Double
        ' Carries the running value from one row to the next, just as Qty2 does for quantity.
        Dim AmtIn As Double

        ' This line is used to check whether the Refresh Check box is on
        ' or not. It is also used to check whether the previous report generation process
        ' was finished / completed or not. 
        If RefreshReport.Checked = True And ReportReload = True Then
            ' Sets the Global Variable To Stop the Report Generation Process.
            AppGlobals.tmpentercnt = True
            ' No data is loaded in this branch, and control falls through to ReportEnd, which sets
            ' these flags again.
            AppGlobals.reportAbort = True

            ' Making Progress Bar Invisible..
            PrgressBar.Visible = False

            ' This line processes the System for which the application wait.
            Application.DoEvents()
        Else
            ' Else Part of the if condition which check whether the last report generation
            ' process is completed or not....
            ' Puts the Value of ReportReload To True, which will not let the user 
            ' reload the same report if the Checked box is in Check State.
            ReportReload = True

            ' Every layout step below starts from empty columns and items, so a reload never mixes
            ' with the previous grid.
            LableHading.Text = "Item Ledger Bin Wise Report"

            'Initializing and Clearing Control
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            initializeFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            '-- Column Adding in List View --
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("VchNo", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Bin No", 100, HorizontalAlignment.Left)
            ' Columns go in this fixed order: quantity in, quantity out, Amount, Balance, Value.
            ' The row loop fills cells from index 4 in the same order, so the two blocks must
            ' change together. With only flags 7 and 10 set, the columns are Main Qty In at 4,
            ' Main Qty Out at 5, Amount at 6, Balance at 7 and Value at 8.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Main Qty In", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Alt Qty In", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Sub Qty In", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Main Qty Out", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Alt Qty Out", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Sub Qty Out", 150, HorizontalAlignment.Right)
            End If

            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            End If
            ' Balance is the one numeric column added whatever the flags are.
            MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            '-- Column Adding in List View --

            initializeFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            '*******************************
            '-----Show Report Data----------
            'Check Whether All Bins, Bin Group Or Selected Bin .....
            If ReportFilters(3) = "ALL" Then
                ' The header names four scope values, but the query below narrows only for "Under
                ' MC" and "ONE"; any other value returns the item across all bins.
                Lbl_Header2.Text = "All Bin"
            ElseIf ReportFilters(3) = "GROUP" Then             ' Bin Group
                Lbl_Header2.Text = "Bin Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ONE" Then               'Selected Bin
                Lbl_Header2.Text = "Bin Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Bin"
            End If
            Lbl_Header3.Text = "Item Name : " & ReportFilters(2)
            ' Lbl_Header5 gets the formatted date here, but the opening-stock line written after
            ' the loop replaces it when the loop runs to the end.
            Lbl_Header4.Text = "Report as on  : " & ReportFilters(1)
            'Date
            If AppGlobals.Comp_CompanyDateType = CompantDateType_English Then
                Lbl_Header5.Text = "Report as on : " & DateToStringFormat(CDate(ReportFilters(1)))
            Else
                Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            'Date

            Dim drArray(16) As String
            FillColumnsStr("StockLedgerBinWiseItem", MastList)

            Dim vchtypeClause As String

            ' The setting decides only whether rows of voucher type 39 are kept; the other listed
            ' types are always dropped.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                vchtypeClause = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                vchtypeClause = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            '-------------------------------------------
            strname = "select * from ( select dated, VchNo, VchType ,vchcode, MasterCode2,mastercode, (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=MasterBinItem.MasterCode)) as unit,"
            ' Correlated subqueries add the series of each voucher from tran1, the bin name from
            ' MasterCode2, and the unit name found through the item's v1 link in master1.
            strname = strname & "(select seriescode from tran1 where vchcode=MasterBinItem.vchcode) as series,"
            strname = strname & " (select Name from master1 where code=MasterBinItem.MasterCode2) as Bname , V1, V2,V3,v4,v6 "
            strname = strname & " from MasterBinItem"
            ' Under SQL precedence the tran1 test reads as (adjrectype in (25,8) and vchtype in
            ' (9,2)) or a listed series code, so a voucher matching either part is dropped.
            strname = strname & " where " & vchtypeClause & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
            ' Only an upper date bound is set, so all history up to the report date is read and
            ' the running balance is cumulative from the first movement.
            strname = strname & " and  dated <=" & DateToString(CDate(ReportFilters(1)), 0, False) & ""
            ' The item name is turned into its code here; the query always covers this single
            ' item.
            strname = strname & " and mastercode = " & AppGlobals.MasterName2Code(ReportFilters(2), 6, 0) & " "
            '--------------------------------------------

            If ReportFilters(3) = "ALL" Then
                strname = strname & ""
            ElseIf ReportFilters(3) = "Under MC" Then
                strname = strname & " and mastercode1 = " & AppGlobals.MasterName2Code(ReportFilters(4), 11, 0) & " "
            ElseIf ReportFilters(3) = "ONE" Then               'Selected Bin
                strname = strname & " and mastercode2 = " & AppGlobals.MasterName2Code(ReportFilters(5), 130, 0) & " "
            End If

            ' The outer filter keeps only vouchers whose tran1.v40 is nonzero. The order by dated,
            ' VchCode and VchNo fixes the sequence in which the balances accumulate.
            strname = strname & " ) as v where v.vchcode in (select vchcode from tran1 where v40 <> 0)  order by dated,VchCode,VchNo "

            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(strname, 1)

            ' Counter starts at 1, so with 4 records the bar reads 25, 50, 75 and 100 as the rows
            ' are read.
            counter = 1
            Dim Balance As Double
            Dim BalanceValue As Double
            Dim OpnAmt As Double = 0
            Dim Opnqty As Double = 0
            ' The first row seeds the balances directly and later rows add to them, which gives
            ' the same result as starting from zero. For V1 of 10, -3 and +5, Balance reads 10, 7
            ' and 12.
            Dim balFlag = 1, balFlag2 = 1
            Dim ii = 1

            While rs.EOF = False
                ' Check Variable Which check whether the Cancel Button is Clicked or not.
                If AppGlobals.reportAbort = True Then GoTo ReportEnd

                'Increase the count of Progress Bar
                PrgressBar.Value = counter / rs.RecordCount * 100
                ' Increase Count By 1
                counter = counter + 1
                'Setting Initial Value to the row array
                drArray(0) = ""
                ' drArray holds 17 slots, but at most 13 columns are built. Only slots 0 to 15 are
                ' cleared, so slot 16 is never written.
                drArray(1) = ""
                drArray(2) = ""
                drArray(3) = ""
                drArray(4) = ""
                drArray(5) = ""
                drArray(6) = ""
                drArray(7) = ""
                drArray(8) = ""
                drArray(9) = ""
                drArray(10) = ""
                drArray(11) = ""
                drArray(12) = ""
                drArray(13) = ""
                drArray(14) = ""
                drArray(15) = ""
                ii = 4
                '---VchType=0 for Opening
                If rs.Fields("VchType").Value = 0 Then
                    ' If more than one opening row is returned, the last one wins for Opnqty and
                    ' OpnAmt; each of them still adds to the running balances below.
                    Opnqty = CDbl(Cur2Str(rs.Fields("V1").Value, 2))
                    If IsDBNull(rs.Fields("unit").Value) = False Then
                        Unit = rs.Fields("unit").Value
                    End If
                    OpnAmt = CDbl(Cur2Str(rs.Fields("v6").Value, 2))
                End If
                '---VchType=0 for Opening
                If balFlag = 1 Then
                    ' V1 is added as read. Positive values are receipts and negative values are
                    ' issues, as the in and out columns below treat them.
                    Balance = rs.Fields("V1").Value
                    Qty2 = Balance
                    balFlag = 2
                Else
                    Balance = Qty2 + rs.Fields("V1").Value
                    Qty2 = Balance
                End If
                If balFlag2 = 1 Then
                    ' V6 is summed with its sign, so the Value column is a net running amount,
                    ' while the Amount column shows each row's magnitude.
                    BalanceValue = rs.Fields("v6").Value
                    AmtIn = BalanceValue
                    balFlag2 = 2
                Else
                    BalanceValue = AmtIn + rs.Fields("v6").Value
                    AmtIn = BalanceValue
                End If
                If AppGlobals.Comp_CompanyDateType = CompantDateType_English Then
                    drArray(0) = DateToStringFormat(rs.Fields("dated").Value)
                Else
                    drArray(0) = Trim(Format(rs.Fields("dated").Value, "dd-MM-yyyy"))
                End If
                drArray(1) = Trim(rs.Fields("VchNo").Value) 'invoice no
                If rs.Fields("VchType").Value = 0 Then 'For Opening Balance
                    drArray(2) = "Opn"
                Else
                    drArray(2) = AppGlobals.Vchtype2ShortName(rs.Fields("VchType").Value)
                End If
                ' Appending an empty string turns a Null bin name into text.
                drArray(3) = rs.Fields("Bname").Value & ""
                ii = 4
                'Quantity in columns
                If ReportFilters(7) = "Y" Then
                    ' Only a positive V1 fills the In cell; zero or negative leaves it blank but
                    ' still moves ii on, so later cells stay aligned with their columns.
                    If rs.Fields("V1").Value > 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("V1").Value, 2)
                        ' An empty footer slot is treated as 0 before adding. The sum is
                        ' reformatted to 2 decimals on each row, so the total is built from
                        ' rounded strings.
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        ' Footer totals are updated before the VchType check at the end of the
                        ' loop, so opening rows count in the totals even though they are not
                        ' listed.
                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V1").Value), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = ""
                        ii = ii + 1
                    End If
                End If
                If ReportFilters(8) = "Y" Then
                    If rs.Fields("V2").Value > 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("V2").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V2").Value), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = ""
                        ii = ii + 1
                    End If
                End If
                If ReportFilters(9) = "Y" Then
                    If rs.Fields("V3").Value > 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("V3").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V3").Value), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = ""
                        ii = ii + 1
                    End If
                End If

                'Quantity out columns
                If ReportFilters(7) = "Y" Then
                    ' Out cells show the negated value of a negative quantity, so a V1 of -3 shows
                    ' 3 under Main Qty Out and adds 3 to that footer.
                    If rs.Fields("V1").Value < 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("V1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V1").Value * -1), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = ""
                        ii = ii + 1
                    End If
                End If
                If ReportFilters(8) = "Y" Then
                    If rs.Fields("V2").Value < 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("V2").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V2").Value * -1), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = ""
                        ii = ii + 1
                    End If
                End If

                If ReportFilters(9) = "Y" Then
                    If rs.Fields("V3").Value < 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("V3").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V3").Value * -1), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = ""
                        ii = ii + 1
                    End If
                End If


                If ReportFilters(10) = "Y" Then
                    ' Both branches store a magnitude: a V6 of -250 shows 250 and adds 250 to the
                    ' footer. A zero V6 falls to the else branch and shows a formatted zero rather
                    ' than a blank.
                    If rs.Fields("v6").Value > 0 Then
                        drArray(ii) = Cur2Str(rs.Fields("v6").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V6").Value), 2)
                        ii = ii + 1
                    Else
                        drArray(ii) = Cur2Str(rs.Fields("v6").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ii))) = 0 Then Throw_Total_Footer(ii) = 0

                        Throw_Total_Footer(ii) = Cur2Str(Throw_Total_Footer(ii) + CDbl(rs.Fields("V6").Value * -1), 2)
                        ii = ii + 1
                    End If
                End If
                ' Balance is always written after the optional amount cell. It uses 2 decimals,
                ' while the value below uses the company currency decimals.
                drArray(ii) = Cur2Str(Balance, 2)
                ii = ii + 1


                If ReportFilters(10) = "Y" Then
                    drArray(ii) = Cur2Str(BalanceValue, DefaultInfoSettings.CurrencyDecimalPlace)
                    ii = ii + 1
                End If

                'Puts the Record from array to listview
                If rs.Fields("VchType").Value <> 0 Then
                    Dim its4 As New ListViewItem(drArray)
                    its4.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("series").Value & ";"
                    MastList.Items.Add(its4)
                End If
                ' The loop exits only through EOF or the abort GoTo, so this step must be reached
                ' on every pass.
                rs.MoveNext()
            End While
            ' Runs only when the loop ends without an abort, and replaces the date shown in
            ' Lbl_Header5 with the opening quantity and unit, plus the opening amount when amounts
            ' are shown.
            If ReportFilters(10) = "Y" Then
                Lbl_Header5.Text = "Opn. Qty. : " & ReturnDecimalPointQtyDisplayStr(Opnqty, InventorySettings.QtyDecimal) & "(" & Unit & ")" & " , Opn.Amt. : " & Cur2Str(OpnAmt, DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                Lbl_Header5.Text = "Opn. Qty. : " & ReturnDecimalPointQtyDisplayStr(Opnqty, InventorySettings.QtyDecimal) & "(" & Unit & ")"
            End If
        End If

' Reached in three ways: the refresh branch, the abort GoTo, and the normal end of the loop.
ReportEnd:
        ' The refresh branch never creates rs, so the Nothing check keeps Close from being called
        ' on a missing recordset.
        If rs IsNot Nothing AndAlso rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        ' Since this step is completed, 
        ' Puts the Value of Global Variables tmpentercnt & reportAbort to True [Stopped] 
        AppGlobals.tmpentercnt = True
        ' Whatever the path, both flags end True, so any later loop that checks reportAbort stops
        ' at once until the flags are reset.
        AppGlobals.reportAbort = True

        ' Making Progress Bar Invisible..
        PrgressBar.Visible = False

        ' Lets the hidden progress bar and the filled list repaint before control returns to the
        ' caller.
        Application.DoEvents()
    End Sub
#End Region

End Class
