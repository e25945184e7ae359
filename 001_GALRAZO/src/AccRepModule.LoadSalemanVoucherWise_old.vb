' Fills a ListView with a salesman-wise voucher report. It picks which of three salesman slots to
' show and builds the matching columns. It then queries grouped tran2 lines, using subqueries into
' tran1, and writes one row per group. Each numeric cell is also added into Throw_Total_Footer at
' the same index as its column, so footer slot n holds the running total of column n. ReportReload
' is shared with the caller, so a repeat call while RefreshReport is checked only resets the abort
' flags and returns.
Partial Public Class AccRepModule

    ''' <summary>
    ''' Positions in ReportFilters used here: 0 is the scope (ALL, GROUP or ONE) and 1 the salesman
    ''' or group name. 2 and 3 are the from and to dates. 4 is a Y flag that widens voucher-type
    ''' codes, 5 a Y flag for the quantity column, and 6 the quantity field choice. 7 is the voucher
    ''' class, 8 the salesman slot, and 9 a Y flag that blanks repeat lines of one voucher.
    ''' Throw_Total_Footer must hold at least as many entries as the widest row written, because
    ''' cells are added into it by column index.
    ''' </summary>
    Public Sub LoadSalemanVoucherWise_old(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList,
                                      ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim FindQuery As String
        Dim Selectfields As String
        Dim CalTotoal As Boolean
        Dim cnt As String
        Dim CurKey As Long
        Dim FromDate As String
        Dim ToDate As String
        Dim Criteria As String
        Dim Row() As String
        Dim Qty_Str As String
        Dim li As ListViewItem
        Dim sp As Boolean
        Dim rp As Boolean
        Dim jv As Boolean
        Dim SelectCriteria As String
        Dim Transfer4BankReconciliationSeries As String
        Dim PrevBlockNo As String
        Dim cntRec As Integer
        Dim TotalRecords As Integer
        Dim StockItemDis As Double
        Dim RsQuery As ADODB.Recordset

        ' Both flags being true means the report was already loaded and the refresh box is still
        ' checked. In that case the method only sets the two ReportOptions flags, hides the
        ' progress bar and processes pending messages, leaving the ListView and the footer
        ' untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is ByRef, so setting it here changes the caller's copy. The first call
            ' loads the report, and any later call with RefreshReport checked takes the early exit
            ' above.
            ReportReload = True
            LableHading.Text = "Salesman Wise"
            ' Items and columns are both cleared, so the column indexes used for Row and for
            ' Throw_Total_Footer start again at zero.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The shared helper resets the header and footer labels, and receives the footer
            ' array, before any column or total is written.
            CommonFunc4ReportFooterSetText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            sp = False
            rp = False
            jv = False
            Selectfields = "117"
            ' sp, rp and jv flag salesman slots one, two and three. With ALL, NumberOfSaleman
            ' decides how many slots are on, counting from the first: a value of 2 turns on sp and
            ' rp. Any count other than 1, 2 or 3 leaves all three off, so no salesman columns are
            ' added and the query gets no salesman condition.
            If ReportFilters.Item(8) = "ALL" Then
                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                    sp = True
                    Selectfields = "117"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                    sp = True
                    rp = True
                    Selectfields = "117,118"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                    sp = True
                    rp = True
                    jv = True
                    Selectfields = "117,118,119"
                End If
            Else
                ' A named slot turns on only its own flag. SaleMan 2 therefore shows just the
                ' second salesman's columns and, for scope ONE, filters on v85 alone. An
                ' unrecognised value leaves every flag off.
                If ReportFilters.Item(8) = "SaleMan 1" Then
                    sp = True
                    Selectfields = "117"
                ElseIf ReportFilters.Item(8) = "SaleMan 2" Then
                    rp = True
                    Selectfields = "117,118"
                ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
                    jv = True
                    Selectfields = "117,118,119"
                End If
            End If

            ' These are the fixed leading columns, indexes 0 to 3. Row cells are written in the
            ' same order, so any change here must be matched in the row-filling code and in the
            ' continuation-row blanks.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)

            ' The optional quantity column shifts every later index by one. The row code checks
            ' the same filter before writing a quantity cell, which keeps later cells under the
            ' right headers.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Bill Qty.", 150, HorizontalAlignment.Right)
            End If
            ' Bill Amount and Taxable Amount complete the voucher block. In the rows, the column
            ' headed Taxable Amount receives the spamt subquery value, not the sum(v99) taxable
            ' value.
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Taxable Amount", 150, HorizontalAlignment.Right)

            ' The ALL branch and the Else branch add the same block for each enabled slot: name,
            ' amount and basis, followed by commission columns. They differ only in which flags
            ' can be on. The widest possible header is 4 fixed + 1 quantity + 2 amounts + 3 slots
            ' × 7 = 28 columns.
            If ReportFilters.Item(8) = "ALL" Then
                If sp = True Then
                    MastList.Columns.Add("Saleman1 Name", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)
                    ' A specific voucher class at index 7 gives exactly one commission column per
                    ' slot. Any other value adds one column for each of SMSale, SMPurchase,
                    ' SMReceipt and SMPayment that is on, up to four per slot.
                    If ReportFilters.Item(7) = "SALE" Then
                        MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                    Else
                        If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                        End If
                    End If
                End If


                ' The second slot uses the same layout as the first. In the row code its cells
                ' come from v85, v91 and v94.
                If rp = True Then
                    MastList.Columns.Add("Saleman2 Name", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "SALE" Then
                        MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                    Else
                        If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                        End If
                    End If
                End If

                ' The third slot uses the same layout. In the row code its cells come from v86,
                ' v92 and v95.
                If jv = True Then
                    MastList.Columns.Add("Saleman3 Name", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)

                    If ReportFilters.Item(7) = "SALE" Then
                        MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                    Else
                        If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                        End If
                    End If
                End If
            Else
                ' Single-slot branch: only the flag set from index 8 can be true, so at most one
                ' of the three blocks below adds columns.
                If sp = True Then
                    MastList.Columns.Add("Saleman1 Name", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "SALE" Then
                        MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                    Else
                        If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                        End If
                    End If
                End If

                If rp = True Then
                    MastList.Columns.Add("Saleman2 Name", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "SALE" Then
                        MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                    Else
                        If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                        End If
                    End If
                End If

                If jv = True Then
                    MastList.Columns.Add("Saleman3 Name", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "SALE" Then
                        MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                        MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                        MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                    ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                        MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                    Else
                        If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
                        End If
                        If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
                        End If
                    End If
                End If
            End If

            ' Each CommissionApp setting chooses, for one slot, whether that slot's Salesman
            ' Sale/Purchase Amount is read from the taxableval2 alias or the taxableval alias.
            ' Both aliases are sum(v99) in the query, so either choice reads the same number.
            Dim TaxablevalueComputedIsBilledAmount As Boolean = False
            Dim TaxablevalueComputedIsCGSTAmount As Boolean = False
            Dim TaxablevalueComputedIsSGSTAmount As Boolean = False

            If AccountSettings.udtAccountSalesManConfigDet.CommissionApp1 = "Voucher Level" Then
                TaxablevalueComputedIsBilledAmount = True
            End If

            If AccountSettings.udtAccountSalesManConfigDet.CommissionApp2 = "Voucher Level" Then
                TaxablevalueComputedIsCGSTAmount = True
            End If

            If AccountSettings.udtAccountSalesManConfigDet.CommissionApp3 = "Voucher Level" Then
                TaxablevalueComputedIsSGSTAmount = True
            End If

            ' These hold the amounts for slots one, two and three in that order. They are reset to
            ' zero for every record and set only when the record starts a new voucher, so a
            ' continuation line shows 0 in each slot's amount cell.
            Dim CalBlockTotal As Double = 0
            Dim TotalTotalAssable As Double = 0
            Dim BlockTotal As Double = 0

            ' Row has indexes 0 to 30. The loop clears 0 to 27, which covers the 28-column widest
            ' header. A record writes at most 4 + 1 + 2 + 3 × 4 = 19 cells, well inside that
            ' range.
            ReDim Row(30)

            ' Both helpers are called with the report key and the ListView after the full column
            ' set is in place and before any item is added.
            CommonFunc4ReportMinimizePreviousQuery("SalemanVoucherWise", MastList)

            CommonFunc4ReportCreateListViewColumns(MastList)

            ' Details view is what makes the added columns and subitems visible. Grid lines and
            ' full-row selection only affect display and selection.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' This is header text only. GROUP adds no group condition to the query: only ONE adds
            ' a salesman-code test, and GROUP follows the same nonzero checks as ALL.
            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "Salesman Name : All Salesman "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "Salesman Group :  " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Lbl_Header4.Text = "Salesman Name  :  " & ReportFilters.Item(1)
            End If


            ' The dates at indexes 2 and 3 are parsed with CDate, so they must be strings CDate
            ' accepts. The same two values bound the query through FormatDateLiteral.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & ap(CDate(ReportFilters.Item(2))) & " To : " & ap(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If

            ' cnt restarts for every record anyway. CurKey starts at a large negative sentinel, so
            ' unless some vchcode equals it, the first record is always treated as a new voucher.
            cnt = 0
            CurKey = -99999999999999
            Qty_Str = ""
            ' This comma list is used only when index 7 is ALL. It starts with -1 so the IN list
            ' is never empty, even when every salesman setting is off. For example, SMSale and
            ' SMReceipt on with index 4 = Y give -1,9,3,14.
            Transfer4BankReconciliationSeries = "-1"
            ' With index 4 = Y, sales also take code 3 and purchases take code 10. These are the
            ' same two codes whose values get their signs flipped in the row code.
            If ReportFilters.Item(4) = "Y" Then

                If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",9,3"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",2,10"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",19"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",14"
                End If

            Else
                If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",9"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",2"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",19"
                End If

                If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then
                    Transfer4BankReconciliationSeries = Transfer4BankReconciliationSeries & ",14"
                End If

            End If

            ' Class ALL uses the settings-driven list. A single class uses fixed codes, widened by
            ' index 4 for SALE and PURCHASE only. Each fixed set matches the vchtype tests in the
            ' commission branches below, so a returned record of that class always gets its
            ' commission cell.
            If ReportFilters.Item(7) = "ALL" Then
                SelectCriteria = " and vchtype  in (" & Transfer4BankReconciliationSeries & ")"
            ElseIf ReportFilters.Item(4) = "Y" Then
                If ReportFilters.Item(7) = "SALE" Then
                    SelectCriteria = " and vchtype in(3,9) "
                ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                    SelectCriteria = " and vchtype in(10,2)  "
                ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                    SelectCriteria = " and vchtype = " & 14
                ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                    SelectCriteria = " and vchtype = " & 19
                End If
            Else
                If ReportFilters.Item(7) = "SALE" Then
                    SelectCriteria = " and vchtype = " & 9
                ElseIf ReportFilters.Item(7) = "PURCHASE" Then
                    SelectCriteria = " and vchtype = " & 2
                ElseIf ReportFilters.Item(7) = "RECEIPT" Then
                    SelectCriteria = " and vchtype = " & 14
                ElseIf ReportFilters.Item(7) = "PAYMENT" Then
                    SelectCriteria = " and vchtype = " & 19
                End If

            End If

            CalTotoal = False
            PrevBlockNo = ""
            cntRec = 1
            TotalRecords = 0
            StockItemDis = 0

            ' CalTotoal is already true before the index 8 checks, and PrevBlockNo is still empty,
            ' so none of the checks change it and the query block always runs.
            CalTotoal = True

            If ReportFilters.Item(8) = "ALL" Then
                CalTotoal = True
            ElseIf ReportFilters.Item(8) = "SaleMan 1" Then
                If PrevBlockNo = "Salesman1" Then
                    CalTotoal = True
                End If

            ElseIf ReportFilters.Item(8) = "SaleMan 2" Then
                If PrevBlockNo = "Salesman2" Then
                    CalTotoal = True
                End If

            ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
                If PrevBlockNo = "Salesman3" Then
                    CalTotoal = True
                End If
            End If


            If CalTotoal = True Then

                ' Criteria stays empty, so the quantity subqueries match on vchcode alone.
                Criteria = ""
                FromDate = ""
                ToDate = ""

                ' Index 6 picks the field summed for the qty alias: Main reads v145, Sub reads
                ' v147, and anything else reads v146. The Bill Qty cell itself is taken from
                ' billqty, which is sum(v145) negated.
                If ReportFilters.Item(5) = "Y" Then
                    If ReportFilters.Item(6) = "Main" Then
                        Qty_Str = "(select sum(v145) from tran2 as t1 where t1.vchcode=tran2.vchcode" & Criteria & ") as qty,"
                    ElseIf ReportFilters.Item(6) = "Sub" Then
                        Qty_Str = "(select sum(v147) from tran2 as t1 where t1.vchcode=tran2.vchcode" & Criteria & ") as qty,"
                    Else
                        Qty_Str = "(select sum(v146) from tran2 as t1 where t1.vchcode=tran2.vchcode" & Criteria & ") as qty,"
                    End If
                End If
                FindQuery = ""
                Dim Decimal1 As Double = 0
                Dim StartValue As Integer = 0

                ' The query returns one row per distinct combination of the grouped columns. A
                ' voucher whose tran2 lines differ in salesman codes, basis or tax fields
                ' therefore yields several rows. billamt sums the tran1 amounts for the whole
                ' voucher regardless of those groups.
                FindQuery = "select seriescode,dated,vchcode,vchtype,vchno," & Qty_Str & "v84,v85,v86,v90,v91,v92,v93,v94,v95,sum(v145) * -1 as billqty ," &
                            "(select sum(amount) as amt from tran1 as t where t.vchcode=tran2.vchcode) as billamt"
                ' These are two aliases for the same sum(v99). The CommissionApp flags pick
                ' between them per slot.
                FindQuery = FindQuery & ",sum(v99) as taxableval,sum(v99) as taxableval2"
                ' spamt sums v151 over the trantype 1 lines of the voucher on the same date. A
                ' NULL result here also leaves the three tax values from v93 to v95 at zero in the
                ' row code.
                FindQuery = FindQuery & ",(select sum(v151) from tran2 as t1 where t1.dated = tran2.dated and  t1.vchcode=tran2.vchcode and t1.trantype=1) as spamt"
                FindQuery = FindQuery & ",(select sum(amount) from tran1 as t where t.dated = tran2.dated  and t.vchcode=tran2.vchcode and t.vchtype in(" & 19 & "," & 14 & ")) as rpamt"
                ' pname takes v1 from tran1 for the voucher. The row code turns it into a display
                ' name with MasterCode2Name.
                FindQuery = FindQuery & ",(select v1 from tran1 as t where t.vchcode=tran2.vchcode) as pname"

                FindQuery = FindQuery & "  from tran2"

                ' Only trantype 1 lines inside the inclusive date range are selected.
                ' SelectCriteria then restricts the voucher types.
                FindQuery = FindQuery & "  where  trantype = 1 and dated>= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "  and dated<= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & SelectCriteria


                ' Scope ONE converts the name at index 1 into a code, once per enabled slot, and
                ' compares it with v84, v85 or v86.
                If ReportFilters.Item(0) = "ONE" Then
                    ' When all slots are shown, the conditions are OR-joined inside one
                    ' parenthesis. With NumberOfSaleman = 2 and a code of 12, the text is and (v84
                    ' = 12 or v85 = 12). With 3 slots, the v86 term closes the parenthesis itself;
                    ' with 1 slot it reads and (v84 = 12).
                    If ReportFilters.Item(8) = "ALL" Then
                        If sp = True Then
                            FindQuery = FindQuery & "  and (v84 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                        End If
                        If rp = True Then
                            FindQuery = FindQuery & "  or v85 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                        End If
                        If jv = True Then
                            FindQuery = FindQuery & "  or v86 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0) & ")"
                        ElseIf sp = True And jv = False Then

                            FindQuery = FindQuery & ")"
                        End If
                    ElseIf ReportFilters.Item(8) = "SaleMan 1" Then
                        If sp = True Then
                            FindQuery = FindQuery & "  and v84 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                        End If
                    ElseIf ReportFilters.Item(8) = "SaleMan 2" Then
                        If rp = True Then
                            FindQuery = FindQuery & "  and v85 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                        End If
                    ElseIf ReportFilters.Item(8) = "SaleMan 3" Then
                        If jv = True Then
                            FindQuery = FindQuery & "  and v86 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)
                        End If
                    End If
                Else
                    ' Other scopes require a nonzero code in each enabled slot. The conditions are
                    ' AND-joined, so with three slots on, a line missing any one salesman code is
                    ' left out.
                    If sp = True Then
                        FindQuery = FindQuery & "  and v84 <> 0  "
                    End If
                    If rp = True Then
                        FindQuery = FindQuery & "  and v85 <> 0  "
                    End If
                    If jv = True Then
                        FindQuery = FindQuery & "  and v86 <> 0  "
                    End If
                End If
                ' Ordering by dated then vchcode keeps the lines of one voucher next to each
                ' other. The CurKey comparison relies on this adjacency to blank repeat lines.
                FindQuery = FindQuery & "  group by seriescode,dated,vchcode,vchtype,vchno,v84,v85,v86,v90,v91,v92,v93,v94,v95 order by dated,vchcode"
                FindQuery = FindQuery & ""
                FindQuery = FindQuery & ""

                RsQuery = New ADODB.Recordset
                ' The recordset returned by RunSqlQueryReturn replaces the one created on the line
                ' before. If the cursor reports RecordCount as -1, as ADO does for some cursor
                ' types, the loop below is skipped.
                RsQuery = QueryExecutor.RunSqlQueryReturn(FindQuery, 1)
                ProgressCounter = 1
                ' An empty result skips the loop and leaves footer slot 2 unchanged. The footer
                ' helper still runs at the end.
                If RsQuery.RecordCount > 0 Then
                    Do While RsQuery.EOF = False

                        ' Value is set before the counter advances. With 4 records it goes 25, 50,
                        ' 75, 100, reaching 100 on the last record.
                        PrgressBar.Value = (ProgressCounter / RsQuery.RecordCount) * 100
                        ProgressCounter += 1
                        ' Records whose three salesman codes are all zero are dropped here. The
                        ' progress counter has already advanced for them, so the bar still moves.
                        If RsQuery.Fields("v84").Value = 0 And RsQuery.Fields("v85").Value = 0 And RsQuery.Fields("v86").Value = 0 Then
                            RsQuery.MoveNext()
                            Continue Do
                        End If
                        ' Every cell up to the widest header width is cleared, so no text from the
                        ' previous record carries into this one.
                        Row(0) = ""
                        Row(1) = ""
                        Row(2) = ""
                        Row(3) = ""
                        Row(4) = ""
                        Row(5) = ""
                        Row(6) = ""
                        Row(7) = ""
                        Row(8) = ""
                        Row(9) = ""
                        Row(10) = ""
                        Row(11) = ""
                        Row(12) = ""
                        Row(13) = ""
                        Row(14) = ""
                        Row(15) = ""
                        Row(16) = ""
                        Row(17) = ""
                        Row(18) = ""
                        Row(19) = ""
                        Row(20) = ""
                        Row(21) = ""
                        Row(22) = ""
                        Row(23) = ""
                        Row(24) = ""
                        Row(25) = ""
                        Row(26) = ""
                        Row(27) = ""

                        StockItemDis = 0
                        ' The tax values start at zero for every record. A record with a NULL
                        ' spamt therefore shows blank commission cells and adds nothing to their
                        ' totals.
                        Dim BillCGST As Double = 0
                        Dim BillSGST As Double = 0
                        Dim BillIGST As Double = 0

                        ' The slot amounts reset here stay zero unless the new-voucher branch
                        ' below sets them.
                        CalBlockTotal = 0
                        TotalTotalAssable = 0
                        BlockTotal = 0

                        ' cnt is the shared column index for Row and Throw_Total_Footer, and it
                        ' restarts at zero for each record.
                        cnt = 0

                        ' v93, v94 and v95 are read only when spamt is not NULL. A NULL in any one
                        ' of them also leaves that value at zero.
                        If Not IsDBNull(RsQuery.Fields("spamt").Value) Then
                            If Not IsDBNull(RsQuery.Fields("v93").Value) Then
                                BillCGST = RsQuery.Fields("v93").Value
                            End If
                            If Not IsDBNull(RsQuery.Fields("v94").Value) Then
                                BillSGST = RsQuery.Fields("v94").Value
                            End If
                            If Not IsDBNull(RsQuery.Fields("v95").Value) Then
                                BillIGST = RsQuery.Fields("v95").Value
                            End If
                        End If

                        ' Codes 3 and 10 are shown with inverted signs. A stored tax value of 50
                        ' becomes -50 here, and the bill amount, spamt and slot amounts are
                        ' negated the same way further down.
                        If RsQuery.Fields("vchtype").Value = 3 Or RsQuery.Fields("vchtype").Value = 10 Then
                            StockItemDis = StockItemDis * -1
                            BillCGST = BillCGST * -1
                            BillSGST = BillSGST * -1
                            BillIGST = BillIGST * -1
                        End If

                        ' A record starts a new voucher when its vchcode differs from CurKey.
                        ' CurKey moves only when index 9 is Y, so otherwise every record counts as
                        ' new and prints full details, even a second line of the same voucher.
                        If CurKey <> RsQuery.Fields("vchcode").Value Then

                            ' This counts new-voucher records only. After the loop the total is
                            ' added into footer slot 2, the Vch No column.
                            TotalRecords = TotalRecords + 1

                            'FILL IN DETAILS1
                            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                                ' The row date follows the same company date setting used for the
                                ' header, so the two formats agree.
                                Row(cnt) = ap(CDate(RsQuery.Fields("dated").Value))
                                cnt = cnt + 1
                            Else
                                Row(cnt) = Format(RsQuery.Fields("dated").Value, "dd-MM-yyyy")
                                cnt = cnt + 1
                            End If

                            ' The party name from the pname code, the trimmed voucher number and
                            ' the short voucher-type name fill cells 1 to 3.
                            Row(cnt) = MasterData.MasterCode2Name(RsQuery.Fields("pname").Value)
                            cnt = cnt + 1
                            Row(cnt) = Trim(RsQuery.Fields("vchno").Value)
                            cnt = cnt + 1
                            Row(cnt) = MasterData.Vchtype2ShortName(RsQuery.Fields("VchType").Value)
                            cnt = cnt + 1
                            ' Each slot's amount is read only for a new voucher, so a voucher's
                            ' taxable sum is not repeated on its continuation lines. A NULL sum
                            ' leaves the amount at zero.
                            If TaxablevalueComputedIsBilledAmount = True Then
                                If Not IsDBNull(RsQuery.Fields("taxableval2").Value) Then
                                    CalBlockTotal = RsQuery.Fields("taxableval2").Value
                                End If
                            Else
                                If Not IsDBNull(RsQuery.Fields("taxableval").Value) Then
                                    CalBlockTotal = RsQuery.Fields("taxableval").Value
                                End If
                            End If

                            If TaxablevalueComputedIsCGSTAmount = True Then
                                If Not IsDBNull(RsQuery.Fields("taxableval2").Value) Then
                                    TotalTotalAssable = RsQuery.Fields("taxableval2").Value
                                End If
                            Else
                                If Not IsDBNull(RsQuery.Fields("taxableval").Value) Then
                                    TotalTotalAssable = RsQuery.Fields("taxableval").Value
                                End If
                            End If

                            If TaxablevalueComputedIsSGSTAmount = True Then
                                If Not IsDBNull(RsQuery.Fields("taxableval2").Value) Then
                                    BlockTotal = RsQuery.Fields("taxableval2").Value
                                End If
                            Else
                                If Not IsDBNull(RsQuery.Fields("taxableval").Value) Then
                                    BlockTotal = RsQuery.Fields("taxableval").Value
                                End If
                            End If

                            ' For the quantity cell, billqty is sum(v145) × -1, and it is negated
                            ' again for codes 10 and 2. For example, sum(v145) = -5 gives billqty
                            ' 5, shown as 5 for code 9 and -5 for code 2.
                            If ReportFilters.Item(5) = "Y" Then
                                If RsQuery.Fields("vchtype").Value = 10 Or RsQuery.Fields("vchtype").Value = 2 Then
                                    Row(cnt) = FormatAmount(RsQuery.Fields("billqty").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ' A blank footer slot is seeded with 0 before adding. The
                                    ' slots are strings, and an empty string cannot be converted
                                    ' to a number for the addition.
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + CDbl(RsQuery.Fields("billqty").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(RsQuery.Fields("billqty").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + CDbl(RsQuery.Fields("billqty").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            End If

                            ' The bill amount is negated for codes 3 and 10. A code 3 voucher with
                            ' billamt 1180 shows -1180 and lowers the column total by 1180.
                            If RsQuery.Fields("vchtype").Value = 3 Or RsQuery.Fields("vchtype").Value = 10 Then
                                Row(cnt) = FormatAmount(RsQuery.Fields("billamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + CDbl(RsQuery.Fields("billamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1
                            Else
                                Row(cnt) = FormatAmount(RsQuery.Fields("billamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + CDbl(RsQuery.Fields("billamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1
                            End If

                            ' spamt fills the column headed Taxable Amount using the same sign
                            ' rule. A NULL spamt leaves the cell blank and the total unchanged,
                            ' but cnt still advances so the later cells stay aligned.
                            If RsQuery.Fields("vchtype").Value = 3 Or RsQuery.Fields("vchtype").Value = 10 Then
                                If Not IsDBNull(RsQuery.Fields("spamt").Value) Then
                                    Row(cnt) = FormatAmount(RsQuery.Fields("spamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + CDbl(RsQuery.Fields("spamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                End If
                            Else
                                If Not IsDBNull(RsQuery.Fields("spamt").Value) Then
                                    Row(cnt) = FormatAmount(RsQuery.Fields("spamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + CDbl(RsQuery.Fields("spamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                End If
                            End If

                        Else

                            ' This is a continuation line of the voucher shown above. It blanks as
                            ' many cells as the new-voucher branch writes: four fixed cells, one
                            ' more when quantity is on, then bill amount and Taxable Amount. That
                            ' keeps the salesman cells under the same headers, and nothing is
                            ' added to the totals for these cells.
                            Row(cnt) = ""
                            cnt = cnt + 1

                            Row(cnt) = ""
                            cnt = cnt + 1

                            Row(cnt) = ""
                            cnt = cnt + 1

                            Row(cnt) = ""
                            cnt = cnt + 1

                            If ReportFilters.Item(5) = "Y" Then
                                Row(cnt) = ""
                                cnt = cnt + 1
                            End If

                            Row(cnt) = ""
                            cnt = cnt + 1

                            Row(cnt) = ""
                            cnt = cnt + 1

                        End If

                        ' Slot one takes its name from v84 and its amount from CalBlockTotal. Its
                        ' basis comes from v90 with a percent sign, and its commission cell comes
                        ' from BillCGST.
                        If sp = True Then
                            Row(cnt) = MasterData.MasterCode2Name(RsQuery.Fields("v84").Value)
                            cnt = cnt + 1

                            ' With no quantity column, the slot one name sits at index 7 and this
                            ' amount at index 8. For a code 3 record with a taxable sum of 1000,
                            ' the amount shows -1000 and footer slot 8 drops by 1000.
                            If RsQuery.Fields("vchtype").Value = 3 Or RsQuery.Fields("vchtype").Value = 10 Then
                                Row(cnt) = FormatAmount(CalBlockTotal * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (CalBlockTotal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1
                            Else
                                Row(cnt) = FormatAmount(CalBlockTotal, DefaultInfoSettings.CurrencyDecimalPlace)

                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (CalBlockTotal), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1

                            End If

                            ' The basis cell is not totalled, so its footer slot keeps whatever
                            ' the caller left in it.
                            Row(cnt) = FormatAmount(RsQuery.Fields("v90").Value, DefaultInfoSettings.CurrencyDecimalPlace) + "%"
                            cnt = cnt + 1

                            ' With a single class chosen at index 7, the commission cell is
                            ' written only when the voucher type belongs to that class.
                            ' SelectCriteria already limits the returned types to that class, so
                            ' the cell is written for every record.
                            If ReportFilters.Item(7) = "SALE" And (RsQuery.Fields("VchType").Value = 9 Or RsQuery.Fields("VchType").Value = 3) Then
                                ' A zero tax value leaves the cell blank and adds nothing to the
                                ' total, but the index still advances.
                                If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "PURCHASE" And (RsQuery.Fields("VchType").Value = 2 Or RsQuery.Fields("VchType").Value = 10) Then
                                If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "RECEIPT" And RsQuery.Fields("VchType").Value = 14 Then
                                If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "PAYMENT" And RsQuery.Fields("VchType").Value = 19 Then
                                If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            Else
                                ' For class ALL, each voucher type falls into at most one of the
                                ' four groups, so at most one commission cell is written for this
                                ' slot. A type outside every group writes none and leaves cnt
                                ' where it is.
                                If RsQuery.Fields("VchType").Value = 9 Or RsQuery.Fields("VchType").Value = 3 Then
                                    If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 2 Or RsQuery.Fields("VchType").Value = 10 Then
                                    If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 14 Then
                                    If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 19 Then
                                    If IsDBNull(BillCGST) Or BillCGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillCGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillCGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                            End If

                        End If

                        ' Slot two mirrors slot one. It uses v85 for the name, TotalTotalAssable
                        ' for the amount, v91 for the basis and BillSGST for the commission cell.
                        If rp = True Then
                            Row(cnt) = MasterData.MasterCode2Name(RsQuery.Fields("v85").Value)
                            cnt = cnt + 1

                            If RsQuery.Fields("vchtype").Value = 3 Or RsQuery.Fields("vchtype").Value = 10 Then
                                Row(cnt) = FormatAmount(TotalTotalAssable * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (TotalTotalAssable * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1
                            Else
                                Row(cnt) = FormatAmount(TotalTotalAssable, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (TotalTotalAssable), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1

                            End If

                            Row(cnt) = FormatAmount(RsQuery.Fields("v91").Value, DefaultInfoSettings.CurrencyDecimalPlace) + "%"
                            cnt = cnt + 1

                            ' The same class and voucher-type rules as in slot one apply here,
                            ' using BillSGST.
                            If ReportFilters.Item(7) = "SALE" And (RsQuery.Fields("VchType").Value = 9 Or RsQuery.Fields("VchType").Value = 3) Then
                                If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "PURCHASE" And (RsQuery.Fields("VchType").Value = 2 Or RsQuery.Fields("VchType").Value = 10) Then
                                If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "RECEIPT" And RsQuery.Fields("VchType").Value = 14 Then
                                If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "PAYMENT" And RsQuery.Fields("VchType").Value = 19 Then
                                If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            Else
                                If RsQuery.Fields("VchType").Value = 9 Or RsQuery.Fields("VchType").Value = 3 Then
                                    If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 2 Or RsQuery.Fields("VchType").Value = 10 Then
                                    If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 14 Then
                                    If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 19 Then
                                    If IsDBNull(BillSGST) Or BillSGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillSGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillSGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                            End If

                        End If

                        ' Slot three mirrors slot one. It uses v86 for the name, BlockTotal for
                        ' the amount, v92 for the basis and BillIGST for the commission cell.
                        If jv = True Then
                            Row(cnt) = MasterData.MasterCode2Name(RsQuery.Fields("v86").Value)
                            cnt = cnt + 1

                            If RsQuery.Fields("vchtype").Value = 3 Or RsQuery.Fields("vchtype").Value = 10 Then
                                Row(cnt) = FormatAmount(BlockTotal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BlockTotal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1
                            Else
                                Row(cnt) = FormatAmount(BlockTotal, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If
                                Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BlockTotal), DefaultInfoSettings.CurrencyDecimalPlace)
                                cnt = cnt + 1
                            End If

                            Row(cnt) = FormatAmount(RsQuery.Fields("v92").Value, DefaultInfoSettings.CurrencyDecimalPlace) + "%"
                            cnt = cnt + 1

                            ' The same class and voucher-type rules as in slot one apply here,
                            ' using BillIGST.
                            If ReportFilters.Item(7) = "SALE" And (RsQuery.Fields("VchType").Value = 9 Or RsQuery.Fields("VchType").Value = 3) Then
                                If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "PURCHASE" And (RsQuery.Fields("VchType").Value = 2 Or RsQuery.Fields("VchType").Value = 10) Then
                                If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "RECEIPT" And RsQuery.Fields("VchType").Value = 14 Then
                                If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            ElseIf ReportFilters.Item(7) = "PAYMENT" And RsQuery.Fields("VchType").Value = 19 Then
                                If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                    Row(cnt) = ""
                                    cnt = cnt + 1
                                Else
                                    Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                        Throw_Total_Footer(cnt) = 0
                                    End If
                                    Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                    cnt = cnt + 1
                                End If
                            Else

                                If RsQuery.Fields("VchType").Value = 9 Or RsQuery.Fields("VchType").Value = 3 Then
                                    If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 2 Or RsQuery.Fields("VchType").Value = 10 Then
                                    If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 14 Then
                                    If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                                If RsQuery.Fields("VchType").Value = 19 Then
                                    If IsDBNull(BillIGST) Or BillIGST = 0 Then
                                        Row(cnt) = ""
                                        cnt = cnt + 1
                                    Else
                                        Row(cnt) = FormatAmount(BillIGST, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                            Throw_Total_Footer(cnt) = 0
                                        End If
                                        Throw_Total_Footer(cnt) = FormatAmount(Throw_Total_Footer(cnt) + (BillIGST), DefaultInfoSettings.CurrencyDecimalPlace)
                                        cnt = cnt + 1
                                    End If
                                End If

                            End If

                        End If

                        ' CurKey is updated only when index 9 is Y. In that case the next record
                        ' of the same voucher takes the continuation path. CLng of a NULL vchcode
                        ' would throw.
                        If ReportFilters.Item(9) = "Y" Then
                            CurKey = CLng(RsQuery.Fields("vchcode").Value)
                        End If

                        ' The item is built from the whole Row array, not just the cells written
                        ' for this record.
                        li = New ListViewItem(Row)

                        ' The helper receives the same Row and the voucher code before the item is
                        ' added to the list.
                        GenerateReportDataLoading4DateFilteredReports(MastList, Row, 0, 1, 1, 1, CLng(RsQuery.Fields("vchcode").Value))
                        ' The Tag packs vchcode, vchtype and seriescode, each followed by a
                        ' semicolon. A code 9 voucher numbered 1025 in series 4 gives 1025;9;4;.
                        li.Tag = RsQuery.Fields("vchcode").Value & ";" & RsQuery.Fields("vchtype").Value & ";" & RsQuery.Fields("seriescode").Value & ";"
                        MastList.Items.Add(li)

                        RsQuery.MoveNext()
                    Loop

                    ' After the loop, footer slot 2, under Vch No, gets the count of new-voucher
                    ' records added to whatever it already held. With 42 vouchers and a blank
                    ' slot, it becomes FormatAmount(42), with the currency decimal places.
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                        Throw_Total_Footer(2) = 0
                    End If
                    Throw_Total_Footer(2) = FormatAmount(Throw_Total_Footer(2) + (TotalRecords), DefaultInfoSettings.CurrencyDecimalPlace)

                    cnt = cnt + 1
                End If

            End If

            ' The footer array is replaced by the helper's result. Because the parameter is ByRef,
            ' the caller's variable now refers to that result.
            Throw_Total_Footer = CommonFunc4ReportCalculateFooter(MastList, Throw_Total_Footer)

            ' These are the same closing steps as the early exit: both ReportOptions flags are
            ' set, the progress bar is hidden and pending messages are processed. The caller
            ' therefore sees the same end state on either path.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
    End Sub

End Class
