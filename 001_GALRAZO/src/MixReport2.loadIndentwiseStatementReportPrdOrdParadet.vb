' Builds a production-order statement in a ListView for one item, one party and one voucher. Each
' order line (method 1) in VchItemRef is shown with its quantity and pending balance. Below it
' come the lines whose refcode points back to it (method 2); each shows an adjusted quantity and
' the running pending balance. The unit mode in ReportFilters(6) decides which unit groups appear,
' and the header columns and the per-row Details array are laid out by the same rules so each cell
' lands under its heading. Column totals build up in Throw_Total_Footer at the same column
' positions, and AppGlobals.reportAbort both stops the row loop and is set again when the method
' ends.
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Drawing.Printing
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the party (MC) name, 1 the item name, 2 the voucher
    ''' code, 3 and 4 the From and To dates, 5 a master1 column name placed into the item-name
    ''' subquery, 6 the unit mode, 8 a "Y" that turns on parameter filters, and 9 to 13 the
    ''' parameter codes. Throw_Total_Footer is indexed by column number and gets added to, not
    ''' replaced.
    ''' </summary>
    Sub loadIndentwiseStatementReportPrdOrdParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and ReportReload is already True, the call reads no rows.
        ' It only raises the re-entry and abort flags and hides the progress bar. Otherwise the
        ' whole report is rebuilt.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before the method falls through to its
            ' closing steps.
            Application.DoEvents()
        Else

        ' Set before loading so that a later call with the refresh box ticked takes the stop-only
        ' branch above instead of loading again.
        ReportReload = True
        LableHading.Text = "Production Order Statement"
        ' Items and columns are both cleared because the column count depends on the unit mode and
        ' can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        fgh(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' These four columns are shared by every unit mode and match Details(0) to Details(3) in
        ' every row: date, voucher number, voucher type and reference number.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)

        ' "All" shows every unit group whatever the inventory settings are. Each group has unit
        ' name, indent, adjust and pending, so rows fill Details(0) to Details(15).
        If ReportFilters.Item(6) = "All" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)

        ElseIf ReportFilters.Item(6) = "Both" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)
            If InventorySettings.AltUnit = True Then
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)
            End If
            If InventorySettings.SubUnit = True Then
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
            End If
        Else
            ' Every other mode gets one generic group of four columns. The row code fills it only
            ' for "Main", "Alternate" and "Sub", so any other value leaves those four cells empty.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Indent Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjust Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
        End If
        ' The unit mode is shown as typed. Parameter names are appended below when parameter
        ' filtering is on.
        Lbl_Header2.Text = "Unit : " & ReportFilters(6) & ""
        ' paraFilter collects extra AND conditions for the order-line query's WHERE clause. It
        ' stays empty unless ReportFilters(8) is "Y".
        Dim paraFilter As String = ""
        If ReportFilters(8) = "Y" Then
            ' Each of ReportFilters(9) to (13) that is not empty adds its parameter name to the
            ' header and narrows the order lines by para1 to para5. The filter only reaches the
            ' order-line query, not the adjustment query.
            If Trim(Len(ReportFilters(9))) > 0 Then
                Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(9))
                ' Doubling single quotes keeps a code that contains an apostrophe inside the SQL
                ' string literal; for example O'B is sent as 'O''B'.
                paraFilter = paraFilter & " and para1='" & Replace(ReportFilters(9), "'", "''") & "'"
            End If
            If Trim(Len(ReportFilters(10))) > 0 Then
                Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(10))
                paraFilter = paraFilter & " and para2='" & Replace(ReportFilters(10), "'", "''") & "'"
            End If
            If Trim(Len(ReportFilters(11))) > 0 Then
                Lbl_Header2.Text = Lbl_Header2.Text & " Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(11))
                paraFilter = paraFilter & " and para3='" & Replace(ReportFilters(11), "'", "''") & "'"
            End If
            If Trim(Len(ReportFilters(12))) > 0 Then
                Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(12))
                paraFilter = paraFilter & " and para4='" & Replace(ReportFilters(12), "'", "''") & "'"
            End If
            If Trim(Len(ReportFilters(13))) > 0 Then
                Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(13))
                paraFilter = paraFilter & " and para5='" & Replace(ReportFilters(13), "'", "''") & "'"
            End If

        End If

        ' The From and To dates appear only in the header text. The queries below select by
        ' voucher code and do not use them. Both branches format the date as day, month, year,
        ' either through CTODATE or with an explicit dd-MM-yyyy pattern.
        If AppGlobals.Comp_CompanyDateType = dd_MM_YYYY Then
            Lbl_Header3.Text = "From : " & CTODATE(CDate(ReportFilters(3))) & " To : " & CTODATE(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
        Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(0)

        ' Details is reused for every row. New ListViewItem(Details) turns each array element into
        ' a cell, so any slots past the visible columns become hidden trailing subitems.
        Dim Details(40) As String
        Dim LvwItm As ListViewItem
        Dim sSql As String
        ' Details view with grid lines and full-row selection is set after the columns exist and
        ' before any rows are added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Each order row is built with correlated subqueries. scode is the series code from tran1,
        ' and vtype is the first print name in master1 with MasterType 21 whose v1 equals the
        ' voucher type. The item's display name comes from the column named in ReportFilters(5).
        ' The three unit names are read from the master1 records whose codes are stored in v1, v4
        ' and v8 of the item's record.
        sSql = " select vchcode,dated,vchno,vchtype,partycode,itemcode,refcode,refno"
        sSql = sSql & ",(select seriescode from tran1 where vchcode=VchItemRef.vchcode) as scode"
        sSql = sSql & ",(select top 1 printname from master1 where v1=VchItemRef.vchtype and MasterType=21) as vtype"
        sSql = sSql & ",(select " & ReportFilters(5) & " from master1 where code=VchItemRef.itemcode) as ItemName"
        sSql = sSql & ",(select name from master1 where code=VchItemRef.partycode) as MCName"
        sSql = sSql & ",(select m.name from master1 as m where m.code=(select v1 from master1 where code=VchItemRef.itemcode)) as MUnitName"
        sSql = sSql & ",(select m.name from master1 as m where m.code=(select v4 from master1 where code=VchItemRef.itemcode)) as AUnitName"
        sSql = sSql & ",(select m.name from master1 as m where m.code=(select v8 from master1 where code=VchItemRef.itemcode)) as SUnitName"
        sSql = sSql & ",MainQty, AltQty, SubQty "

        ' Item and party names are turned into codes through MasterName2Code with type arguments 6
        ' and 11. Val turns the voucher filter into a number, so text that does not start with
        ' digits becomes 0. Method 1 picks the order lines themselves.
        sSql = sSql & " from VchItemRef   where itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode = " & MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0) & " and vchcode=" & Val(ReportFilters(2)) & " and method=1 " & paraFilter & " "

        ' Ordering by refno then refcode keeps lines of the same reference next to each other in
        ' the list.
        sSql = sSql & " order by refno,refcode  "

        Dim ReportTable As ADODB.Recordset
        ReportTable = New ADODB.Recordset
        ' The new Recordset created just above is replaced by the one the query returns. Reading
        ' starts at its first row.
        ReportTable = QueryExecutor.RunSqlQueryReturn(sSql, 1)


        ' rno counts the order rows read so far and drives the progress bar.
        Dim rno As Integer
        rno = 1

        ' MainP, AltP and SubP hold the pending balance of the current order line in each unit.
        ' They are reset for each order row and then moved by each adjustment row listed under it.
        Dim MainP As Double = 0
        Dim AltP As Double = 0
        Dim SubP As Double = 0
        Dim i As Integer = 0
        ' One pass per order line. Each pass adds the order row and then all of its adjustment
        ' rows before moving on.
        While (ReportTable.EOF = False)

            ' The abort flag is checked only here, once per order line. If it is already True when
            ' the loop starts, no rows are added. If it turns True during a load, rows added so
            ' far stay in the list.
            If AppGlobals.reportAbort = True Then

                Exit While
            Else


                ' rno starts at 1, so the bar reaches 100 on the last row. With 4 order rows the
                ' values are 25, 50, 75 and 100.
                PrgressBar.Value = CInt((rno / ReportTable.RecordCount) * 100)
                rno = rno + 1
            End If

            ' Only Details(0) to Details(39) are reset. Any cell not written for this row stays
            ' empty and does not keep a value from the previous row.
            For k As Integer = 0 To 39
                Details(k) = ""
            Next
            ' i is the column cursor. It goes up after every cell, even when the field is DBNull
            ' and the cell stays empty, so later values keep their column positions.
            i = 0
            MainP = 0
            AltP = 0
            SubP = 0

            If IsDBNull(ReportTable.Fields("dated").Value) = False Then
                If AppGlobals.Comp_CompanyDateType = dd_MM_YYYY Then
                    Details(i) = CTODATE(ReportTable.Fields("dated").Value)
                Else
                    Details(i) = Format(ReportTable.Fields("dated").Value, "dd-MM-yyyy")
                End If
            End If
            i = i + 1
            If IsDBNull(ReportTable.Fields("vchno").Value) = False Then
                Details(i) = Trim(ReportTable.Fields("vchno").Value)
            End If
            i = i + 1
            If IsDBNull(ReportTable.Fields("vtype").Value) = False Then
                ' The " (PO) " suffix marks the order line. Adjustment rows below show the bare
                ' voucher type.
                Details(i) = ReportTable.Fields("vtype").Value & " (PO) "
            End If
            i = i + 1
            If IsDBNull(ReportTable.Fields("refno").Value) = False Then
                Details(i) = ReportTable.Fields("refno").Value
            End If
            i = i + 1
            ' Order-row layout for each unit group: unit name, then indent quantity, then an empty
            ' adjust cell, then pending equal to the same quantity. For example, MainQty 100 gives
            ' indent 100, an empty adjust cell and pending 100.
            If ReportFilters.Item(6) = "All" Then
                If IsDBNull(ReportTable.Fields("MUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("MUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("MainQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("MainQty").Value, 2)
                    ' An empty footer slot is seeded with 0 so the addition that follows is
                    ' numeric. The running sum is rounded to 2 places after each addition.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("MainQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("MainQty").Value) = False Then
                    ' If MainQty is DBNull, the indent cell stays empty, but MainP stays 0. The
                    ' pending cell then shows the rounded 0 and adds 0 to its total.
                    MainP = ReportTable.Fields("MainQty").Value
                End If
                Details(i) = NumberToWords.Rounding(MainP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                ' The pending total gets the order quantity here and each adjustment's raw
                ' quantity later. It therefore ends as the sum of the final pending balances:
                ' order 100 with one adjustment of -30 gives 100 + (-30) = 70.
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + MainP, 2)
                i = i + 1

                ' In "All" mode the alternate group fills Details(8) to (11) whatever
                ' InventorySettings says, matching the unconditional alternate header columns.
                If IsDBNull(ReportTable.Fields("AUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("AUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("AltQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("AltQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("AltQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("AltQty").Value) = False Then
                    AltP = ReportTable.Fields("AltQty").Value
                End If
                Details(i) = NumberToWords.Rounding(AltP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + AltP, 2)
                i = i + 1
                ' The sub group fills Details(12) to (15) in the same pattern, with SubP as its
                ' pending balance.
                If IsDBNull(ReportTable.Fields("SUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("SUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("SubQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("SubQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("SubQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("SubQty").Value) = False Then
                    SubP = ReportTable.Fields("SubQty").Value
                End If
                Details(i) = NumberToWords.Rounding(SubP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + SubP, 2)
                i = i + 1
            ElseIf ReportFilters.Item(6) = "Both" Then
                If IsDBNull(ReportTable.Fields("MUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("MUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("MainQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("MainQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("MainQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("MainQty").Value) = False Then
                    MainP = ReportTable.Fields("MainQty").Value
                End If
                Details(i) = NumberToWords.Rounding(MainP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + MainP, 2)
                i = i + 1
                If InventorySettings.AltUnit = True Then
                    If IsDBNull(ReportTable.Fields("AUnitName").Value) = False Then
                        Details(i) = ReportTable.Fields("AUnitName").Value
                    End If
                    i = i + 1
                    If IsDBNull(ReportTable.Fields("AltQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(ReportTable.Fields("AltQty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("AltQty").Value), 2)
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(ReportTable.Fields("AltQty").Value) = False Then
                        AltP = ReportTable.Fields("AltQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(AltP, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + AltP, 2)
                    i = i + 1
                End If
                If InventorySettings.SubUnit = True Then
                    If IsDBNull(ReportTable.Fields("SUnitName").Value) = False Then
                        Details(i) = ReportTable.Fields("SUnitName").Value
                    End If
                    i = i + 1
                    If IsDBNull(ReportTable.Fields("SubQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(ReportTable.Fields("SubQty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("SubQty").Value), 2)
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(ReportTable.Fields("SubQty").Value) = False Then
                        SubP = ReportTable.Fields("SubQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(SubP, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + SubP, 2)
                    i = i + 1
                End If
            ElseIf ReportFilters.Item(6) = "Main" Then
                If IsDBNull(ReportTable.Fields("MUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("MUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("MainQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("MainQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("MainQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("MainQty").Value) = False Then
                    MainP = ReportTable.Fields("MainQty").Value
                End If
                Details(i) = NumberToWords.Rounding(MainP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + MainP, 2)
                i = i + 1
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                If IsDBNull(ReportTable.Fields("AUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("AUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("AltQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("AltQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("AltQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("AltQty").Value) = False Then
                    AltP = ReportTable.Fields("AltQty").Value
                End If
                Details(i) = NumberToWords.Rounding(AltP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + AltP, 2)
                i = i + 1
            ElseIf ReportFilters.Item(6) = "Sub" Then
                If IsDBNull(ReportTable.Fields("SUnitName").Value) = False Then
                    Details(i) = ReportTable.Fields("SUnitName").Value
                End If
                i = i + 1
                If IsDBNull(ReportTable.Fields("SubQty").Value) = False Then
                    Details(i) = NumberToWords.Rounding(ReportTable.Fields("SubQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(ReportTable.Fields("SubQty").Value), 2)
                End If
                i = i + 1
                Details(i) = ""
                i = i + 1
                If IsDBNull(ReportTable.Fields("SubQty").Value) = False Then
                    SubP = ReportTable.Fields("SubQty").Value
                End If
                Details(i) = NumberToWords.Rounding(SubP, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + SubP, 2)
                i = i + 1
            End If

            ' The Tag packs the voucher code, series code and voucher type, separated by
            ' semicolons and ending with one. For values 1205, 3 and 22 it reads "1205;3;22;".
            LvwItm = New ListViewItem(Details)
            LvwItm.Tag = ReportTable.Fields("vchcode").Value & ";" & ReportTable.Fields("scode").Value & ";" & ReportTable.Fields("vchtype").Value & ";"
            MastList.Items.Add(LvwItm)
            ' The second query uses the same select list but picks method-2 lines whose refcode
            ' equals this order line's refcode. It runs once per order row, so N order lines make
            ' N + 1 queries.
            Dim strSql1 As String = ""
            strSql1 = " select vchcode,dated,vchno,vchtype,partycode,itemcode,refcode,refno"
            strSql1 = strSql1 & ",(select seriescode from tran1 where vchcode=VchItemRef.vchcode) as scode"
            strSql1 = strSql1 & ",(select top 1 printname from master1 where v1=VchItemRef.vchtype and MasterType=21) as vtype"
            strSql1 = strSql1 & ",(select " & ReportFilters(5) & " from master1 where code=VchItemRef.itemcode) as ItemName"
            strSql1 = strSql1 & ",(select name from master1 where code=VchItemRef.partycode) as MCName"
            strSql1 = strSql1 & ",(select m.name from master1 as m where m.code=(select v1 from master1 where code=VchItemRef.itemcode)) as MUnitName"
            strSql1 = strSql1 & ",(select m.name from master1 as m where m.code=(select v4 from master1 where code=VchItemRef.itemcode)) as AUnitName"
            strSql1 = strSql1 & ",(select m.name from master1 as m where m.code=(select v8 from master1 where code=VchItemRef.itemcode)) as SUnitName"
            strSql1 = strSql1 & ",MainQty, AltQty, SubQty "
            strSql1 = strSql1 & " from VchItemRef   where refcode = " & ReportTable.Fields("refcode").Value & " and method=2 "
            strSql1 = strSql1 & " order by refno,refcode  "

            Dim AllDetails1 As New ADODB.Recordset
            AllDetails1 = QueryExecutor.RunSqlQueryReturn(strSql1, 1)
            ' Each adjustment row is added directly below its order row, in refno and refcode
            ' order.
            While (AllDetails1.EOF = False)

                ' Details and the column cursor are reset, but MainP, AltP and SubP are not. The
                ' pending balance therefore carries from one adjustment to the next within the
                ' same order line.
                For k As Integer = 0 To 39
                    Details(k) = ""
                Next
                i = 0

                If IsDBNull(AllDetails1.Fields("dated").Value) = False Then
                    If AppGlobals.Comp_CompanyDateType = dd_MM_YYYY Then
                        Details(i) = CTODATE(AllDetails1.Fields("dated").Value)
                    Else
                        Details(i) = Format(AllDetails1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                End If
                i = i + 1
                If IsDBNull(AllDetails1.Fields("vchno").Value) = False Then
                    Details(i) = Trim(AllDetails1.Fields("vchno").Value)
                End If
                i = i + 1
                If IsDBNull(AllDetails1.Fields("vtype").Value) = False Then
                    Details(i) = AllDetails1.Fields("vtype").Value
                End If
                i = i + 1
                If IsDBNull(AllDetails1.Fields("refno").Value) = False Then
                    Details(i) = AllDetails1.Fields("refno").Value
                End If
                i = i + 1
                ' Adjustment-row layout: unit name, an empty indent cell, the adjust cell with the
                ' quantity negated, and pending equal to the running balance plus the raw
                ' quantity. With order 100 and adjustments of -30 and then -20, the adjust cells
                ' show 30 and 20, and the pending cells show 70 and 50.
                If ReportFilters.Item(6) = "All" Then
                    If IsDBNull(AllDetails1.Fields("MUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("MUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        ' The negated value is used for both the displayed adjust cell and its
                        ' footer total. The balance and the pending total use the raw value. The
                        ' adjust footer in the example above ends at 50.
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("MainQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("MainQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        MainP = MainP + AllDetails1.Fields("MainQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(MainP, 2)
                    ' The pending total is touched only when the quantity is present. A DBNull
                    ' quantity leaves both the balance and the total unchanged, and the pending
                    ' cell repeats the previous balance.
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("MainQty").Value), 2)
                    End If
                    i = i + 1

                    ' The alternate and sub groups repeat the main-group steps with AltP and SubP,
                    ' at the same column positions as the order row above them.
                    If IsDBNull(AllDetails1.Fields("AUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("AUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("AltQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("AltQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                        AltP = AltP + AllDetails1.Fields("AltQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(AltP, 2)
                    If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("AltQty").Value), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("SUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("SUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("SubQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("SubQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                        SubP = SubP + AllDetails1.Fields("SubQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(SubP, 2)
                    If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("SubQty").Value), 2)
                    End If
                    i = i + 1
                ElseIf ReportFilters.Item(6) = "Both" Then
                    If IsDBNull(AllDetails1.Fields("MUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("MUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("MainQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("MainQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        MainP = MainP + AllDetails1.Fields("MainQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(MainP, 2)
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("MainQty").Value), 2)
                    End If
                    i = i + 1
                    If InventorySettings.AltUnit = True Then
                        If IsDBNull(AllDetails1.Fields("AUnitName").Value) = False Then
                            Details(i) = AllDetails1.Fields("AUnitName").Value
                        End If
                        i = i + 1
                        Details(i) = ""
                        i = i + 1
                        If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                            Details(i) = NumberToWords.Rounding(AllDetails1.Fields("AltQty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("AltQty").Value * -1), 2)
                        End If
                        i = i + 1
                        If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                            AltP = AltP + AllDetails1.Fields("AltQty").Value
                        End If
                        Details(i) = NumberToWords.Rounding(AltP, 2)
                        If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("AltQty").Value), 2)
                        End If
                        i = i + 1
                    End If
                    If InventorySettings.SubUnit = True Then
                        If IsDBNull(AllDetails1.Fields("SUnitName").Value) = False Then
                            Details(i) = AllDetails1.Fields("SUnitName").Value
                        End If
                        i = i + 1
                        Details(i) = ""
                        i = i + 1
                        If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                            Details(i) = NumberToWords.Rounding(AllDetails1.Fields("SubQty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("SubQty").Value * -1), 2)
                        End If
                        i = i + 1
                        If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                            SubP = SubP + AllDetails1.Fields("SubQty").Value
                        End If
                        Details(i) = NumberToWords.Rounding(SubP, 2)
                        If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("SubQty").Value), 2)
                        End If
                        i = i + 1
                    End If
                ElseIf ReportFilters.Item(6) = "Main" Then
                    If IsDBNull(AllDetails1.Fields("MUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("MUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("MainQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("MainQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        MainP = MainP + AllDetails1.Fields("MainQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(MainP, 2)
                    If IsDBNull(AllDetails1.Fields("MainQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("MainQty").Value), 2)
                    End If
                    i = i + 1
                ElseIf ReportFilters.Item(6) = "Alternate" Then
                    If IsDBNull(AllDetails1.Fields("AUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("AUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("AltQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("AltQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                        AltP = AltP + AllDetails1.Fields("AltQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(AltP, 2)
                    If IsDBNull(AllDetails1.Fields("AltQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("AltQty").Value), 2)
                    End If
                    i = i + 1
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    If IsDBNull(AllDetails1.Fields("SUnitName").Value) = False Then
                        Details(i) = AllDetails1.Fields("SUnitName").Value
                    End If
                    i = i + 1
                    Details(i) = ""
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                        Details(i) = NumberToWords.Rounding(AllDetails1.Fields("SubQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("SubQty").Value * -1), 2)
                    End If
                    i = i + 1
                    If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                        SubP = SubP + AllDetails1.Fields("SubQty").Value
                    End If
                    Details(i) = NumberToWords.Rounding(SubP, 2)
                    If IsDBNull(AllDetails1.Fields("SubQty").Value) = False Then
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumberToWords.Rounding(Throw_Total_Footer(i) + CDbl(AllDetails1.Fields("SubQty").Value), 2)
                    End If
                    i = i + 1
                End If
                LvwItm = New ListViewItem(Details)

                ' Chocolate text sets adjustment rows apart from order rows, which keep the
                ' default colour.
                LvwItm.ForeColor = Color.Chocolate
                ' Same semicolon-separated Tag format as order rows, holding this adjustment
                ' voucher's own code, series and type.
                LvwItm.Tag = AllDetails1.Fields("vchcode").Value & ";" & AllDetails1.Fields("scode").Value & ";" & AllDetails1.Fields("vchtype").Value & ";"
                MastList.Items.Add(LvwItm)
                ' MoveNext must stay the last step of the inner loop. Without it, EOF never turns
                ' True and the loop does not end.
                AllDetails1.MoveNext()
            End While
            ' After the last adjustment, the outer loop moves to the next order line. The balances
            ' are reset at the top of the next pass.
            ReportTable.MoveNext()
        End While

        End If

        ' Both the stop-only branch and a finished or aborted load end here. reportAbort is left
        ' True, and the progress bar is hidden and repainted.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
