' Builds the Rent Out Charges Statement in a ListView. It resets the list and its columns, then
' queries rent-out reference rows for the chosen date range and account and item filters. It adds
' one row per shown record and keeps running column totals in Throw_Total_Footer. ReportFilters
' carries every choice by position, and one column order drives the headers, the cell array and
' the footer indexes, so all three must change together. A call made while RefreshReport is ticked
' and ReportReload is True only stops the report and hides the progress bar instead of reloading.
Imports System.Windows.Forms

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 3 pick the account and item mode (ONE, GROUP,
    ''' SELECTED or ALL), 1 and 2 hold the account group and name, 4 and 5 the item group and name,
    ''' 6 and 7 the from and to dates, 8 turns on the date columns and 9 the price and amount
    ''' columns. ReportReload is ByRef, so the caller sees it set to True after a load.
    ''' </summary>
    Public Sub loadRentOutCharge(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' With the refresh box ticked after a load has already happened, the call acts as a stop:
        ' it raises reportAbort, which the row loop checks before every record, and skips the
        ' rebuild entirely.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded means the next call with RefreshReport ticked takes the
            ' stop branch above.
            ReportReload = True
            LableHading.Text = "Rent Out Charges Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            MakeHeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' The seven fixed columns take indexes 0 to 6, and Received, Billed and Pending at 4,
            ' 5 and 6 are the first columns totalled in Throw_Total_Footer.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. no.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 140, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 140, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. Received", 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. Billed", 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Pending Qty.", 130, HorizontalAlignment.Right)

            ' Optional columns are appended in this order. With both flags set, Price is index 7,
            ' Amount 8, Issue Date 9, Receive Date 10 and Days 11. With only flag 8 set, Issue
            ' Date moves to 7. The cell filling below must follow the same order.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Price", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            End If

            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Issue Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Receive Date", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Days", 80, HorizontalAlignment.Left)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Sixteen slots cover the twelve columns possible at most, and the array is reused for
            ' every row, with ColCnt restarting at 0 so each shown row rewrites its cells from the
            ' first column.
            Dim ItemColData(15) As String
            Dim ColCnt As Integer = 0
            Dim VoucherGrpData As String = ""

            CreateHeader("RentOutCharge", MastList)

            MastList.BeginUpdate()
            Dim PrnRs As New ADODB.Recordset
            Dim SqlStr As String = ""

            ' The query takes VchItemRef rows with AdjRecType 65. For Method 1 rows only, alias a
            ' finds the Method 2, AdjRecType 64 row on the same voucher and item line. Alias c
            ' then finds the Method 1 row sharing a's RefCode, and its MainQty becomes RefMainQty.
            ' ExistsRef is non-null exactly when some Method 2 row shares the row's RefCode.
            SqlStr = "   Select  vr.Dated,vr.VchNo,vr.VchCode,vr.Method,vr.VchType,vr.Method,vr.RefCode,vr.AdjRecType "
            SqlStr = SqlStr & " ,p.Name As PartyName,i.Name AS ItemName, vr.PartyCode, vr.ItemCode,c.MainQty AS RefMainQty "
            SqlStr = SqlStr & " ,c.AltQty AS RefAltQty,c.SubQty AS RefSubQty,vr.MainQty,vr.AltQty,vr.SubQty "
            SqlStr = SqlStr & " ,vr.Amount, DATEDIFF(DAY, vr.MfgDate, vr.Dated) AS DaysDiff,vr.MfgDate "
            SqlStr = SqlStr & ",vr.Para1, vr.Para2, vr.Para3, vr.Para4, vr.Para5, vr.Para6, vr.Para7, vr.Para8, vr.Para9, vr.Para10,vr.Para11, vr.Para12, "
            SqlStr = SqlStr & "ExistsRef.RefCode AS ExistsRef FROM(((VchItemRef AS vr "
            SqlStr = SqlStr & "left Join Master1 AS p ON p.Code = vr.PartyCode ) "
            SqlStr = SqlStr & vbTab & "Left Join Master1 AS i ON i.Code = vr.ItemCode  ) Left Join VchItemRef AS a ON a.VchCode = vr.VchCode and a.ItemSrNo = vr.ItemSrNo And a.AdjRecType = 64 And a.Method = 2  And vr.Method = 1) "
            SqlStr = SqlStr & "Left Join VchItemRef AS c ON c.RefCode = a.RefCode And c.Method = 1 "
            SqlStr = SqlStr & "Left Join (Select Distinct RefCode From VchItemRef Where Method = 2) AS ExistsRef ON ExistsRef.RefCode = vr.RefCode "
            ' The dates come from filters 6 and 7 through FromDateFilter, and BETWEEN includes
            ' both end dates.
            SqlStr = SqlStr & "WHERE vr.AdjRecType = 65 and vr.Dated between  " & FromDateFilter(CDate(ReportFilters(6)), 0, False) & " and " & FromDateFilter(CDate(ReportFilters(7)), 0, False)
            '-----------Account-----------
            If ReportFilters(0) = "ONE" Then
                ' A mode of ALL, or any other value, adds no account condition. GROUP keeps
                ' parties whose parentgrp matches the named group. SELECTED splices
                ' AppGlobals.TempSelectedAccount straight into the IN clause, so it must hold a
                ' non-empty comma-separated list of codes.
                SqlStr = SqlStr & " and vr.partycode = " & vs.MasterName2Code(CStr(ReportFilters(2)), 2, 0)
            ElseIf ReportFilters(0) = "GROUP" Then
                SqlStr = SqlStr & " and vr.partycode in ( select code from master1 where parentgrp = " & vs.MasterName2Code(CStr(ReportFilters(1)), 1, 0) & ")"
            ElseIf ReportFilters(0) = "SELECTED" Then
                SqlStr = SqlStr & " and vr.partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            '-----------Item-----------
            If ReportFilters(3) = "ONE" Then
                ' Item filtering mirrors the account block, using filters 3, 4 and 5 and
                ' AppGlobals.TempSelectedItem.
                SqlStr = SqlStr & " and vr.itemcode = " & vs.MasterName2Code(CStr(ReportFilters(5)), 6, 0)
            ElseIf ReportFilters(3) = "GROUP" Then
                SqlStr = SqlStr & " and vr.itemcode in ( select code from master1 where parentgrp = " & vs.MasterName2Code(CStr(ReportFilters(4)), 5, 0) & ")"
            ElseIf ReportFilters(3) = "SELECTED" Then
                SqlStr = SqlStr & " and vr.itemcode in (" & AppGlobals.TempSelectedItem & ")"
            End If

            ' Sorting by RefCode and then method puts a reference's Method 1 rows ahead of its
            ' Method 2 rows. This matters because a Method 2 row shows the RefQty left by the rows
            ' before it.
            SqlStr = SqlStr & " order by vr.RefCode,vr.method "

            PrnRs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            Dim RtCnt As Integer
            ' RtCnt starts at 1, so the first record already moves the bar: with 4 records it
            ' reads 25, 50, 75 and then 100.
            RtCnt = 1

            'Account filter criteria
            If ReportFilters(0) = "ONE" Then
                ' The header labels repeat the filters used in the query, and a mode outside the
                ' four known values leaves a label unchanged here.
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            End If


            'Item Master filter criteria
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header3.Text = "Item Name   : All"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header3.Text = "Item Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header3.Text = "Item Name   : Selected"
            End If

            ' Both dates go through CDate, so filters 6 and 7 must hold values CDate accepts, just
            ' as the query already needed.
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            Dim RefQty As Double = 0.0
            ' ShowFlag and RefQty live outside the loop, so a row whose Method is neither 1 nor 2
            ' keeps both values from the row before it.
            Dim ShowFlag As Boolean
            ' reportAbort must be False on entry for any row to load, because the check below runs
            ' before the first record and this method only ever sets the flag to True.
            While PrnRs.EOF = False
                ' The loop stops as soon as AppGlobals.reportAbort is True.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                PrgressBar.Value = CInt((RtCnt / PrnRs.RecordCount) * 100)
                RtCnt = RtCnt + 1

                ColCnt = 0
                ' A Method 1 row is hidden when its RefCode also has a Method 2 row, so only
                ' unmatched references show. Even when hidden, it resets RefQty to its RefMainQty,
                ' or to 0 when nothing joined, and that value carries into the Method 2 rows that
                ' follow it.
                If PrnRs.Fields("Method").Value = 1 Then
                    If IsDBNull(PrnRs.Fields("ExistsRef").Value) = False Then
                        ShowFlag = False
                    Else
                        ShowFlag = True
                    End If
                    RefQty = 0
                    If IsDBNull(PrnRs.Fields("RefMainQty").Value) = False Then
                        RefQty = PrnRs.Fields("RefMainQty").Value
                    End If
                ElseIf PrnRs.Fields("Method").Value = 2 Then
                    ShowFlag = True
                End If

                If ShowFlag = True Then

                    ItemColData(ColCnt) = Format(PrnRs.Fields("Dated").Value, "dd-MM-yyyy")
                    ColCnt = ColCnt + 1
                    ItemColData(ColCnt) = PrnRs.Fields("VchNo").Value
                    ColCnt = ColCnt + 1
                    ItemColData(ColCnt) = PrnRs.Fields("PartyName").Value
                    ColCnt = ColCnt + 1
                    ItemColData(ColCnt) = PrnRs.Fields("ItemName").Value
                    ColCnt = ColCnt + 1
                    ' Quantities are shown unsigned, so a RefQty of -5 appears as 5 and adds 5 to
                    ' the footer. Footer totals are kept as formatted strings: a blank entry is
                    ' first set to 0 so CDbl can read it back, and each new sum is formatted again
                    ' with the company's currency decimals.
                    If RefQty < 0 Then
                        ItemColData(ColCnt) = QuantityDisplay(RefQty * -1, ItemDetail.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RefQty * -1), Company.CurrencyDecimalPlace)
                        ColCnt = ColCnt + 1
                    Else
                        ItemColData(ColCnt) = QuantityDisplay(RefQty, ItemDetail.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(RefQty), Company.CurrencyDecimalPlace)
                        ColCnt = ColCnt + 1
                    End If

                    ' Method 2 rows put MainQty under Billed and 0 under Pending, and Method 1
                    ' rows do the reverse, which keeps the Received, Billed, Pending order. A null
                    ' MainQty leaves its cell blank.
                    If PrnRs.Fields("Method").Value = 2 Then
                        If IsDBNull(PrnRs.Fields("MainQty").Value) = False Then
                            If PrnRs.Fields("MainQty").Value < 0 Then
                                ItemColData(ColCnt) = QuantityDisplay(PrnRs.Fields("MainQty").Value * -1, ItemDetail.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("MainQty").Value * -1), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            Else
                                ItemColData(ColCnt) = QuantityDisplay(PrnRs.Fields("MainQty").Value, ItemDetail.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("MainQty").Value), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            End If
                        Else
                            ' A blank Billed cell leaves this column's footer total untouched.
                            ItemColData(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If
                        ' Pending is always 0 for a Method 2 row, and adding 0 still seeds a blank
                        ' footer entry with a formatted zero.
                        ItemColData(ColCnt) = QuantityDisplay(0, ItemDetail.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(0), Company.CurrencyDecimalPlace)
                        ColCnt = ColCnt + 1


                    ElseIf PrnRs.Fields("Method").Value = 1 Then
                        ' For a Method 1 row, Billed is 0 and the row's own MainQty fills Pending.
                        ItemColData(ColCnt) = QuantityDisplay(0, ItemDetail.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                            Throw_Total_Footer(ColCnt) = 0
                        End If
                        Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(0), Company.CurrencyDecimalPlace)
                        ColCnt = ColCnt + 1
                        If IsDBNull(PrnRs.Fields("MainQty").Value) = False Then
                            If PrnRs.Fields("MainQty").Value < 0 Then
                                ItemColData(ColCnt) = QuantityDisplay(PrnRs.Fields("MainQty").Value * -1, ItemDetail.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("MainQty").Value * -1), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            Else
                                ItemColData(ColCnt) = QuantityDisplay(PrnRs.Fields("MainQty").Value, ItemDetail.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("MainQty").Value), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            End If
                        Else
                            ItemColData(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If
                    End If

                    If ReportFilters(9) = "Y" Then
                        ' Price is Amount divided by MainQty, guarded against nulls and a zero
                        ' quantity, and shown unsigned: an Amount of -300 over a MainQty of 3
                        ' gives -100, shown as 100. The footer adds each row's price, so the Price
                        ' total is a sum of unit prices, not an average.
                        If IsDBNull(PrnRs.Fields("Amount").Value) = False AndAlso IsDBNull(PrnRs.Fields("MainQty").Value) = False AndAlso PrnRs.Fields("MainQty").Value <> 0 Then
                            If (PrnRs.Fields("Amount").Value / PrnRs.Fields("MainQty").Value) < 0 Then
                                ItemColData(ColCnt) = CurrencyFormat((PrnRs.Fields("Amount").Value / PrnRs.Fields("MainQty").Value) * -1, Company.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("Amount").Value / PrnRs.Fields("MainQty").Value) * -1, Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            Else
                                ItemColData(ColCnt) = CurrencyFormat(PrnRs.Fields("Amount").Value / PrnRs.Fields("MainQty").Value, Company.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("Amount").Value / PrnRs.Fields("MainQty").Value), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            End If
                        Else
                            ItemColData(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If

                        ' Amount is also shown unsigned, and a null Amount gives a blank cell
                        ' without touching the total.
                        If IsDBNull(PrnRs.Fields("Amount").Value) = False Then
                            If PrnRs.Fields("Amount").Value < 0 Then
                                ItemColData(ColCnt) = CurrencyFormat(PrnRs.Fields("Amount").Value * -1, Company.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("Amount").Value * -1), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            Else
                                ItemColData(ColCnt) = CurrencyFormat(PrnRs.Fields("Amount").Value, Company.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                    Throw_Total_Footer(ColCnt) = 0
                                End If
                                Throw_Total_Footer(ColCnt) = CurrencyFormat(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(PrnRs.Fields("Amount").Value), Company.CurrencyDecimalPlace)
                                ColCnt = ColCnt + 1
                            End If
                        Else
                            ItemColData(ColCnt) = ""
                            ColCnt = ColCnt + 1
                        End If
                    End If

                    ' The date columns get no footer totals. Issue Date is MfgDate, Receive Date
                    ' is the voucher date, and Days is the server-side DATEDIFF between them, so
                    ' an issue ten days before the voucher date gives 10.
                    If ReportFilters(8) = "Y" Then
                        ItemColData(ColCnt) = Format(PrnRs.Fields("MfgDate").Value, "dd-MM-yyyy")
                        ColCnt = ColCnt + 1

                        ItemColData(ColCnt) = Format(PrnRs.Fields("Dated").Value, "dd-MM-yyyy")
                        ColCnt = ColCnt + 1

                        ItemColData(ColCnt) = PrnRs.Fields("DaysDiff").Value.ToString()
                        ColCnt = ColCnt + 1
                    End If

                    AddDatainList(MastList, ItemColData, 0, 1, 1, 1, 0)

                    Dim LvItem As New ListViewItem(ItemColData)

                    ' The Tag packs a semicolon-separated record with a trailing semicolon. It
                    ' holds the tag name, the party and item names, All, two empty fields, the
                    ' from and to date filters, N and the RefCode. Inserting a field shifts every
                    ' position after it.
                    LvItem.Tag = "DeliveryRentOutDetCharges;" & PrnRs.Fields("PartyName").Value & ";" & PrnRs.Fields("ItemName").Value & ";" & "All" & ";" & "" & ";" & "" & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & "N" & ";" & PrnRs.Fields("RefCode").Value & ";"
                    MastList.Items.Add(LvItem)
                End If
                ' MoveNext also runs for hidden rows, so skipped records still advance RtCnt and
                ' the progress bar.
                PrnRs.MoveNext()
            End While
        End If
        ' EndUpdate and the closing steps run after either branch, so a stop request reaches them
        ' as well as a full load.
        MastList.EndUpdate()

        ' Either path ends with reportAbort and tmpentercnt set to True and the progress bar
        ' hidden, and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
