' Builds a "Rent In Charges Statement" in a ListView from voucher item reference rows of
' adjustment type 67 that fall in a date range, optionally narrowed by party and by item. One
' query returns each reference row with its party and item names, a linked reference quantity and
' a flag that says whether any method-2 row shares its reference code. Rows are read in
' reference-code then method order: a method-1 row sets the received quantity that later method-2
' rows reuse. Each printed row also adds its numeric cells into a per-column footer array that the
' caller passes in. The optional price/amount and date columns are added only when filter flags 9
' and 8 are "Y".
Partial Public Class MixReport2
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the changed footer totals in Throw_Total_Footer
    ''' and the updated ReportReload flag. ReportFilters is read by position: 0 and 3 are the party
    ''' and item modes (ONE, ALL, GROUP, SELECTED), 1, 2, 4 and 5 hold group and single names, 6 and
    ''' 7 hold the date range, and 8 and 9 switch the extra columns.
    ''' </summary>
    Public Sub loadRentInCharge(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportArray() As String
        Dim MasterLvItm As ListViewItem
        Dim ReportArrayItem As Integer
        Dim MyRecordSet As ADODB.Recordset
        Dim Qstring As String
        Dim PartyGrp As String

        ' When the refresh box is ticked and a load has already been marked, nothing is queried;
        ' the abort and enter flags are set and the progress bar is hidden.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' The flag is set before the rows are built, so while the refresh box stays ticked the
            ' next call takes the branch above.
            ReportReload = True
            LableHading.Text = "Rent In Charges Statement"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            SetHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The order of the columns must match the order in which cells are written into
            ' ReportArray below, because the footer totals are indexed by that same cell position.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Vch. no.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 140, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 140, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. Received", 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. Billed", 130, HorizontalAlignment.Left)
            MastList.Columns.Add("Pending Qty.", 130, HorizontalAlignment.Right)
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
            ' Gives slots 0 to 15; the widest row uses 12 cells (7 fixed, 2 for price and amount,
            ' 3 for dates).
            ReDim ReportArray(15)
            ReportArrayItem = 0
            PartyGrp = ""
            BlankListView("RentInCharge", MastList)


            MastList.BeginUpdate()

            MyRecordSet = New ADODB.Recordset
            ' The query selects vr.Method twice and also computes Amount/MainQty unnamed; the loop
            ' reads every column by name, so neither extra column is used.
            Qstring = "   Select  vr.Dated,vr.VchNo,vr.VchCode,vr.Method,vr.VchType,vr.Method,vr.RefCode,vr.AdjRecType "
            Qstring = Qstring & " ,p.Name As PartyName,i.Name AS ItemName, vr.PartyCode, vr.ItemCode,c.MainQty AS RefMainQty "
            Qstring = Qstring & " ,c.AltQty AS RefAltQty,c.SubQty AS RefSubQty,vr.MainQty,vr.AltQty,vr.SubQty "
            Qstring = Qstring & " ,vr.Amount,vr.Amount/vr.MainQty, DATEDIFF(DAY, vr.MfgDate, vr.Dated) AS DaysDiff,vr.MfgDate "
            Qstring = Qstring & ",vr.Para1, vr.Para2, vr.Para3, vr.Para4, vr.Para5, vr.Para6, vr.Para7, vr.Para8, vr.Para9, vr.Para10,vr.Para11, vr.Para12, "
            Qstring = Qstring & "ExistsRef.RefCode AS ExistsRef FROM(((VchItemRef AS vr "
            Qstring = Qstring & "left Join Master1 AS p ON p.Code = vr.PartyCode ) "
            ' Alias a matches only when vr is a method-1 row: a method-2, type-66 row on the same
            ' voucher and item serial number. Its RefCode then leads to c, the method-1 row of
            ' that reference, whose quantities come back as RefMainQty, RefAltQty and RefSubQty.
            Qstring = Qstring & "	Left Join Master1 AS i ON i.Code = vr.ItemCode  ) Left Join VchItemRef AS a ON a.VchCode = vr.VchCode and a.ItemSrNo = vr.ItemSrNo And a.AdjRecType = 66 And a.Method = 2  And vr.Method = 1) "
            Qstring = Qstring & "Left Join VchItemRef AS c ON c.RefCode = a.RefCode And c.Method = 1 "
            ' ExistsRef is non-null only when some method-2 row carries the same RefCode as vr;
            ' DISTINCT keeps this join from multiplying vr rows.
            Qstring = Qstring & "Left Join (Select Distinct RefCode From VchItemRef Where Method = 2) AS ExistsRef ON ExistsRef.RefCode = vr.RefCode "
            ' BETWEEN includes both end dates, taken from filters 6 and 7 and passed through the
            ' date formatter for the database.
            Qstring = Qstring & "WHERE vr.AdjRecType = 67 and vr.Dated between  " & funcStringForDBDateSR(CDate(ReportFilters(6)), 0, False) & " and " & funcStringForDBDateSR(CDate(ReportFilters(7)), 0, False)
            ' "ALL" (or any other value) adds no party condition. GROUP keeps parties whose parent
            ' group code matches; SELECTED inserts the code list held in
            ' AppGlobals.TempSelectedAccount as is.
            If ReportFilters(0) = "ONE" Then
                Qstring = Qstring & " and vr.partycode = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0)
            ElseIf ReportFilters(0) = "GROUP" Then
                Qstring = Qstring & " and vr.partycode in ( select code from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(1), 1, 0) & ")"
            ElseIf ReportFilters(0) = "SELECTED" Then
                Qstring = Qstring & " and vr.partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            ' Item filtering follows the same four modes, using filters 3, 4 and 5 and
            ' AppGlobals.TempSelectedItem.
            If ReportFilters(3) = "ONE" Then
                Qstring = Qstring & " and vr.itemcode = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0)
            ElseIf ReportFilters(3) = "GROUP" Then
                Qstring = Qstring & " and vr.itemcode in ( select code from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(4), 5, 0) & ")"
            ElseIf ReportFilters(3) = "SELECTED" Then
                Qstring = Qstring & " and vr.itemcode in (" & AppGlobals.TempSelectedItem & ")"
            End If
            ' This order puts a reference's method-1 row before its method-2 rows, which the loop
            ' relies on to carry ActQty from one to the next.
            Qstring = Qstring & " order by vr.RefCode,vr.method "
            MyRecordSet = QueryExecutor.RunSqlQueryReturn(Qstring, 1)
            Dim RecordCounter As Integer
            RecordCounter = 1

            ' The header text repeats the chosen filters; an unrecognised mode leaves the label as
            ' SetHeading left it.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            End If
            If ReportFilters(3) = "ONE" Then
                Lbl_Header3.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "ALL" Then
                Lbl_Header3.Text = "Item Name   : All"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header3.Text = "Item Group : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "SELECTED" Then
                Lbl_Header3.Text = "Item Name   : Selected"
            End If

            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            Dim ActQty As Double
            Dim PrnRow As Boolean
            ' ActQty is reset only on method-1 rows, so each method-2 row shows the received
            ' quantity of the last method-1 row read before it.
            ActQty = 0
            Do While Not MyRecordSet.EOF
                ' Checked before every record, so a set abort flag ends the loop and leaves the
                ' rows already added.
                If AppGlobals.reportAbort Then
                    Exit Do
                End If
                ' The ratio is taken as a Double and rounded into the Integer value; the 3rd of 60
                ' records gives 3/60*100 = 5.
                PrgressBar.Value = ((RecordCounter / MyRecordSet.RecordCount) * 100)
                RecordCounter = RecordCounter + 1
                ReportArrayItem = 0

                ' A method-1 row is hidden once any method-2 row exists for its reference code;
                ' otherwise it shows as still pending. Method-2 rows always print.
                If MyRecordSet.Fields("Method").Value = 1 Then
                    If (Not (IsDBNull(MyRecordSet.Fields("ExistsRef").Value))) Then
                        PrnRow = False
                    Else
                        PrnRow = True
                    End If
                    ActQty = 0
                    ' RefMainQty is null when joins a and c found nothing, and the received
                    ' quantity then stays 0.
                    If Not IsDBNull(MyRecordSet.Fields("RefMainQty").Value) Then
                        ActQty = MyRecordSet.Fields("RefMainQty").Value
                    End If
                ElseIf MyRecordSet.Fields("Method").Value = 2 Then

                    PrnRow = True
                End If
                ' A row whose method is neither 1 nor 2 keeps PrnRow from the previous row.
                If PrnRow = True Then
                    ReportArray(ReportArrayItem) = Format(MyRecordSet.Fields("Dated").Value, "dd-MM-yyyy")
                    ReportArrayItem = ReportArrayItem + 1
                    ReportArray(ReportArrayItem) = MyRecordSet.Fields("VchNo").Value
                    ReportArrayItem = ReportArrayItem + 1
                    ReportArray(ReportArrayItem) = MyRecordSet.Fields("PartyName").Value
                    ReportArrayItem = ReportArrayItem + 1
                    ReportArray(ReportArrayItem) = MyRecordSet.Fields("ItemName").Value
                    ReportArrayItem = ReportArrayItem + 1
                    ' Quantities are shown and totalled as magnitudes: an ActQty of -5 shows as 5
                    ' and adds 5 to the column total.
                    If ActQty < 0 Then
                        ReportArray(ReportArrayItem) = FltQty2STr(ActQty * -1, rsCompany.QtyDecimal)

                        ' A footer cell that is still blank is seeded with 0 so CDbl can read it;
                        ' the sum is then stored back as text with the currency decimal places, so
                        ' "12.50" plus 3 gives "15.50" when two places are set.
                        If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                        Throw_Total_Footer(ReportArrayItem) = FormatAmount((CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl((ActQty * -1))), rsCurrency.CurrencyDecimalPlace)
                        ReportArrayItem = ReportArrayItem + 1
                    Else
                        ReportArray(ReportArrayItem) = FltQty2STr(ActQty, rsCompany.QtyDecimal)

                        If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                        Throw_Total_Footer(ReportArrayItem) = FormatAmount((CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(ActQty)), rsCurrency.CurrencyDecimalPlace)
                        ReportArrayItem = ReportArrayItem + 1
                    End If
                    ' Method-2 rows put their own quantity under "Qty. Billed" and 0 under
                    ' "Pending Qty.". Method-1 rows do the opposite, 0 billed and their quantity
                    ' pending. A null MainQty leaves that cell blank and adds nothing to its
                    ' total.
                    If MyRecordSet.Fields("Method").Value = 2 Then
                        If (Not (IsDBNull(MyRecordSet.Fields("MainQty").Value))) Then
                            If MyRecordSet.Fields("MainQty").Value < 0 Then
                                ReportArray(ReportArrayItem) = FltQty2STr(MyRecordSet.Fields("MainQty").Value * -1, rsCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("MainQty").Value * -1), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            Else
                                ReportArray(ReportArrayItem) = FltQty2STr(MyRecordSet.Fields("MainQty").Value, rsCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("MainQty").Value), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            End If
                        Else
                            ReportArray(ReportArrayItem) = ""
                            ReportArrayItem = ReportArrayItem + 1
                        End If
                        ReportArray(ReportArrayItem) = FltQty2STr(0, rsCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                        Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(0), rsCurrency.CurrencyDecimalPlace)
                        ReportArrayItem = ReportArrayItem + 1
                    ElseIf MyRecordSet.Fields("Method").Value = 1 Then
                        ReportArray(ReportArrayItem) = FltQty2STr(0, rsCompany.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                        Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(0), rsCurrency.CurrencyDecimalPlace)
                        ReportArrayItem = ReportArrayItem + 1
                        If (Not (IsDBNull(MyRecordSet.Fields("MainQty").Value))) Then
                            If MyRecordSet.Fields("MainQty").Value < 0 Then
                                ReportArray(ReportArrayItem) = FltQty2STr(MyRecordSet.Fields("MainQty").Value * -1, rsCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("MainQty").Value * -1), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            Else
                                ReportArray(ReportArrayItem) = FltQty2STr(MyRecordSet.Fields("MainQty").Value, rsCompany.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("MainQty").Value), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            End If
                        Else
                            ReportArray(ReportArrayItem) = ""
                            ReportArrayItem = ReportArrayItem + 1
                        End If
                    End If
                    ' Price is Amount divided by MainQty, shown without sign: Amount 150 with
                    ' MainQty -10 gives -15 and is shown and totalled as 15. A null or zero
                    ' MainQty leaves the price cell blank, so no division by zero is attempted.
                    If ReportFilters(9) = "Y" Then
                        If (Not (IsDBNull(MyRecordSet.Fields("Amount").Value))) Then
                            If IsDBNull(MyRecordSet.Fields("MainQty").Value) OrElse MyRecordSet.Fields("MainQty").Value = 0 Then
                                ReportArray(ReportArrayItem) = ""
                                ReportArrayItem = ReportArrayItem + 1
                            ElseIf (MyRecordSet.Fields("Amount").Value / MyRecordSet.Fields("MainQty").Value) < 0 Then
                                ReportArray(ReportArrayItem) = FormatAmount(CDbl((MyRecordSet.Fields("Amount").Value / MyRecordSet.Fields("MainQty").Value) * -1), rsCurrency.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount((CDbl(Throw_Total_Footer(ReportArrayItem)) + (CDbl(MyRecordSet.Fields("Amount").Value / MyRecordSet.Fields("MainQty").Value)) * -1), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            Else
                                ReportArray(ReportArrayItem) = FormatAmount(CDbl((MyRecordSet.Fields("Amount").Value / MyRecordSet.Fields("MainQty").Value)), rsCurrency.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount((CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("Amount").Value / MyRecordSet.Fields("MainQty").Value)), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            End If
                        End If
                        ' The amount cell is also shown as a magnitude, so an Amount of -150 adds
                        ' 150 to the footer.
                        If (Not (IsDBNull(MyRecordSet.Fields("Amount").Value))) Then
                            If MyRecordSet.Fields("Amount").Value < 0 Then
                                ReportArray(ReportArrayItem) = FormatAmount(CDbl(MyRecordSet.Fields("Amount").Value * -1), rsCurrency.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("Amount").Value * -1), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            Else
                                ReportArray(ReportArrayItem) = FormatAmount(CDbl(MyRecordSet.Fields("Amount").Value), rsCurrency.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ReportArrayItem))) = 0 Then Throw_Total_Footer(ReportArrayItem) = 0
                                Throw_Total_Footer(ReportArrayItem) = FormatAmount(CDbl(Throw_Total_Footer(ReportArrayItem)) + CDbl(MyRecordSet.Fields("Amount").Value), rsCurrency.CurrencyDecimalPlace)
                                ReportArrayItem = ReportArrayItem + 1
                            End If
                        End If
                    End If
                    ' Days is DATEDIFF in days from MfgDate to the voucher date, shown under
                    ' "Issue Date" and "Receive Date"; a MfgDate ten days before the voucher date
                    ' gives 10.
                    If ReportFilters(8) = "Y" Then
                        ReportArray(ReportArrayItem) = Format(MyRecordSet.Fields("MfgDate").Value, "dd-MM-yyyy")
                        ReportArrayItem = ReportArrayItem + 1
                        ReportArray(ReportArrayItem) = Format(MyRecordSet.Fields("Dated").Value, "dd-MM-yyyy")
                        ReportArrayItem = ReportArrayItem + 1
                        ReportArray(ReportArrayItem) = MyRecordSet.Fields("DaysDiff").Value
                        ReportArrayItem = ReportArrayItem + 1
                    End If
                    AddItemToList(MastList, ReportArray, 0, 1, 1, 1, 0)


                    MasterLvItm = New ListViewItem(ReportArray)
                    ' The tag is a semicolon-separated string that starts with a report key, then
                    ' party name, item name, "All", two empty fields, the from and to dates, "N"
                    ' and the row's RefCode, ending with a trailing semicolon.
                    MasterLvItm.Tag = "DeliveryRentDetInCharges;" & MyRecordSet.Fields("PartyName").Value & ";" & MyRecordSet.Fields("ItemName").Value & ";" & "All" & ";" & "" & ";" & "" & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & "N" & ";" & MyRecordSet.Fields("RefCode").Value & ";"

                    MastList.Items.Add(MasterLvItm)

                End If
                ' MoveNext comes after the PrnRow check, so hidden rows are skipped but still
                ' counted in the progress bar.
                MyRecordSet.MoveNext()
            Loop
            MyRecordSet.Close()
        End If
        ' Runs on both branches, after the recordset is closed in the building branch.
        MastList.EndUpdate()

        ' Both flags are set and the progress bar hidden on every exit, whether the report was
        ' built, stopped by the abort flag or skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
