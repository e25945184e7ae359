' Builds stock reports into a ListView from TB_StockLedger, with one row per Master1 record of
' MasterType 6, taken in name order. Each method clears the list, calls Build_Report_Header, adds
' its columns, and then runs its own ledger queries for each item through QueryExecutor. Each
' appended row also adds its summed columns into the caller's Throw_Total_Footer strings. Both
' methods share the reportAbort and tmpentercnt fields with the rest of the class: every item loop
' stops once reportAbort is True, and both methods set it True when they finish, so it must be
' cleared before another run can produce rows.
Partial Public Class InvRepModule

    ''' <summary>
    ''' Lists, for each item, the opening quantity, price and amount taken from the last ledger row
    ''' before the from date. It adds the receipts and issues summed between the two dates and the
    ''' closing balance from the last row on or before the to date. ReportFilters(0) and
    ''' ReportFilters(1) must convert with CDate, and ReportFilters(2) must exist because it is
    ''' compared as text.
    ''' </summary>
    Public Sub Testing_report(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        Dim ColoumIndex As Integer

        ' ReportReload acts as a latch. The first call builds the report and leaves it True
        ' through ByRef, so a later call with RefreshReport checked only runs the shutdown steps.
        ' It builds again only after the caller sets ReportReload back to False.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Unmoved Items"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Build_Report_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("OP Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("OP Price", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("OP Amt.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("IN Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("IN  Amt.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Out Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Out Amt.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Bal Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Bal Price", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 200, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' This runs only after all eleven columns exist, under the key "TestingReport", so it
            ' has the complete column set to work on.
            Get_ListView_ColWidthAndAligenment("TestingReport", MastList)

            ' Sixteen slots are declared but only indexes 0 to 10 are filled; index 11 is cleared
            ' with the rest and never given a value.
            Dim FooterArr(15) As String
            Dim InQty As Double
            Dim OutQty As Double
            Dim tmpQuery As String
            Dim RawRs As New ADODB.Recordset
            Dim RawRs_MasterName As New ADODB.Recordset
            Dim DefaultGroup As Integer

            ' No date or movement filter applies here, so every MasterType 6 record is visited,
            ' and the per-item checks below decide which ones produce a row.
            tmpQuery = "Select   Code,Name From Master1     Where MasterType=6 order by name"
            DefaultGroup = 0

            RawRs_MasterName = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)

            i = 1
            ' With no matching items the loop is skipped entirely, and the method falls straight
            ' through to the shutdown steps with an empty list.
            If RawRs_MasterName.RecordCount > 0 Then
                While RawRs_MasterName.EOF = False


                    ' The check runs before any work on an item, so an abort leaves the rows that
                    ' are already added and their partial footer totals in place.
                    If reportAbort = True Then
                        Exit While
                    End If

                    ' The ratio is scaled to 0..100 before i is incremented. With 3 items, the
                    ' values 33.33, 66.67 and 100 become 33, 67 and 100 when stored in the integer
                    ' Value.
                    PrgressBar.Value = (i / RawRs_MasterName.RecordCount) * 100
                    i = i + 1

                    Dim Query As String
                    ' An aggregate with no GROUP BY always returns exactly one row, so RawRs is
                    ' never empty. Its sums are DBNull when the item has no ledger rows in the
                    ' range, which is why every read below checks IsDBNull.
                    Query = "    Select      Sum([InQty]) as QtyIn      ,Sum([InQtyAlt]) as QtyInAlt      ,Sum([InQtySub]) as QtyInSub"
                    Query = Query & " ,Sum([InAmt])  as QtyInAmt     ,Sum([OutQty]) as OutQty      ,Sum([OutQtyAlt]) as OutQtyAlt ,Sum([OutQtySub]) as OutQtySub   ,Sum([OutAmt]) as OutQtyAmt    From  ("
                    Query = Query & " SELECT   [InQty],[InQtyAlt],[InQtySub],[InAmt],[OutQty],[OutQtyAlt],[OutQtySub],[OutAmt],[BalAmt]"
                    ' Both bounds are inclusive, so movements dated on the from date and on the to
                    ' date both count.
                    Query = Query & " FROM TB_StockLedger   where mastercode1=" & RawRs_MasterName.Fields("code").Value & "  and Date>=" & FromDateConversion(CDate(ReportFilters.Item(0)), 0, False) & "   and  Date<=" & FromDateConversion(CDate(ReportFilters.Item(1)), 0, False) & "    ) as RPPP  "

                    RawRs = QueryExecutor.RunSqlQueryReturn(Query, 1)


                    Dim RawRs_OP_CL As ADODB.Recordset
                    RawRs_OP_CL = New ADODB.Recordset

                    ' Merges two single-row subqueries into one row. Each branch puts zeros in the
                    ' other branch's columns, so summing leaves the opening values from the first
                    ' branch and the closing values from the second.
                    Query = "Select Sum (OPQty) as OPPQty,Sum(OpAmt) as OPPAmt , Sum(CLSQTY) as BalQty,Sum(CLSAmt) as BalAmt,Sum(Price) as BalPrice,Sum(opPrec) as opPrice  From ("
                    ' Takes the newest row strictly before the from date as the opening position.
                    ' For example, BalQty 10 at Price 5 gives OPPQty 10 and opPrice 5. With no
                    ' earlier row, this branch is empty and the opening columns sum to 0 from the
                    ' closing branch's zeros.
                    Query = Query & "   Select  * From (SELECT TOP  1   [BalQty] as OPQty,[BalAmt] as OpAmt,0 as ClSQty , 0 as ClsAmt,0 as Price,[Price] as opPrec" & _
                                    "    FROM  TB_StockLedger   where mastercode1=" & RawRs_MasterName.Fields("code").Value & "  and Date<" & FromDateConversion(CDate(ReportFilters.Item(0)), 0, False) & "   Order By [Date] Desc) as Rpt Union All"
                    ' Takes the newest row on or before the to date as the closing position. If
                    ' this branch is also empty, the union has no rows and every sum comes back
                    ' DBNull.
                    Query = Query & "   Select * From (SELECT TOP  1    0 as OPQty,0 as OpAmt, [BalQty] as CLSQty,[BalAmt] as CLSAmt,[Price] as Prec,0 as opPrec" & _
                                    "    FROM  TB_StockLedger   where mastercode1=" & RawRs_MasterName.Fields("code").Value & "  and Date<=" & FromDateConversion(CDate(ReportFilters.Item(1)), 0, False) & "   Order By [Date] Desc) as Rpt2" & _
                                    "  ) as RPT_Group"


                    RawRs_OP_CL = QueryExecutor.RunSqlQueryReturn(Query, 1)


                    ' Items whose closing BalQty is DBNull (no ledger row on or before the to
                    ' date) or exactly 0 produce no row and add nothing to the totals.
                    If RawRs_OP_CL.RecordCount > 0 Then
                        InQty = 0 : OutQty = 0
                        If IsDBNull(RawRs_OP_CL.Fields("BalQty").Value) = True Then
                        Else
                            If RawRs_OP_CL.Fields("BalQty").Value = 0 Then

                            Else

                                ' InQty and OutQty were reset to 0 for this item, so a DBNull sum
                                ' leaves them at 0 rather than keeping the previous item's
                                ' figures.
                                If IsDBNull(RawRs.Fields("QtyIn").Value) = False Then InQty = RawRs.Fields("QtyIn").Value
                                If IsDBNull(RawRs.Fields("OutQty").Value) = False Then OutQty = RawRs.Fields("OutQty").Value
                                ' Under "MOVED ONLY", an item with, for example, In 0 and Out 0 in
                                ' the range jumps past the row-building code. One with In 5 and
                                ' Out 0 is kept.
                                If ReportFilters(2) = "MOVED ONLY" Then
                                    If (InQty + OutQty) = 0 Then GoTo theend
                                End If

                                ' Clearing these slots makes a DBNull field show as a blank cell
                                ' instead of repeating the value from the previous item's row.
                                FooterArr(0) = "" : FooterArr(1) = "" : FooterArr(2) = "" : FooterArr(3) = "" : FooterArr(4) = "" : FooterArr(5) = ""
                                FooterArr(6) = "" : FooterArr(7) = "" : FooterArr(8) = "" : FooterArr(9) = "" : FooterArr(10) = "" : FooterArr(11) = ""


                                ColoumIndex = 0
                                FooterArr(ColoumIndex) = RawRs_MasterName.Fields("name").Value
                                ColoumIndex = ColoumIndex + 1
                                If IsDBNull(RawRs_OP_CL.Fields("OPPQty").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs_OP_CL.Fields("OPPQty").Value, 2)
                                    ' Each total is held as a formatted string. A blank slot is
                                    ' seeded with 0, and VB's implicit string-to-number conversion
                                    ' turns the stored text back into a number for each addition,
                                    ' so Format_Number's output must stay convertible.
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs_OP_CL.Fields("OPPQty").Value), 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                ' Prices are shown per row but are never added to the footer,
                                ' unlike the quantity and amount columns.
                                If IsDBNull(RawRs_OP_CL.Fields("opPrice").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs_OP_CL.Fields("opPrice").Value, 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                If IsDBNull(RawRs_OP_CL.Fields("OPPAmt").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs_OP_CL.Fields("OPPAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs_OP_CL.Fields("OPPAmt").Value), 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                ' InQty is a Double that starts at 0 and is only overwritten by
                                ' non-null values, so this cell and its total are always filled,
                                ' showing 0.00 when there were no receipts.
                                If IsDBNull(InQty) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(InQty, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + InQty, 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                If IsDBNull(RawRs.Fields("QtyInAmt").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("QtyInAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs.Fields("QtyInAmt").Value), 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                ' OutQty follows the same rule, so an item with no issues in the
                                ' range shows 0.00 here.
                                If IsDBNull(OutQty) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(OutQty, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + OutQty, 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                If IsDBNull(RawRs.Fields("OutQtyAmt").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("OutQtyAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs.Fields("OutQtyAmt").Value), 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                ' BalQty is already known to be non-null and non-zero at this
                                ' point, so the closing quantity is always filled and totalled.
                                If IsDBNull(RawRs_OP_CL.Fields("BalQty").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs_OP_CL.Fields("BalQty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs_OP_CL.Fields("BalQty").Value), 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                ' BalPrice is the Price from the closing branch alone, because the
                                ' opening branch contributes 0 to this sum.
                                If IsDBNull(RawRs_OP_CL.Fields("BalPrice").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs_OP_CL.Fields("BalPrice").Value, 2)
                                End If
                                ColoumIndex = ColoumIndex + 1
                                If IsDBNull(RawRs_OP_CL.Fields("BalAmt").Value) = False Then
                                    FooterArr(ColoumIndex) = Format_Number(RawRs_OP_CL.Fields("BalAmt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                    Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs_OP_CL.Fields("BalAmt").Value), 2)
                                End If
                                ColoumIndex = ColoumIndex + 1


                                Dim Item As ListViewItem
                                Item = New ListViewItem(FooterArr)
                                ' The tag packs the key "TestingReport2", the item name and the
                                ' raw to-date filter text, separated by semicolons, for code that
                                ' later reads the selected row's Tag.
                                Item.Tag = "TestingReport2" & ";" & RawRs_MasterName.Fields("name").Value & ";" & ReportFilters.Item(1) & ";"
                                MastList.Items.Add(Item)
                            End If
                        End If
' The label sits inside the RecordCount check, so a skipped item still reaches MoveNext and the
' loop cannot stall on it.
theend:
                    End If
                    RawRs_MasterName.MoveNext()
                End While
            End If
        End If
        ' These steps run on both branches and after an abort, so the progress bar is always
        ' hidden and reportAbort is left True when the method returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Shows, for each item, only the newest ledger row on or before the to date: main, alt and sub
    ''' quantities, price and amount. It uses the same ReportReload latch and shutdown steps as
    ''' Testing_report, but ignores the from date and the movement filter.
    ''' </summary>
    Public Sub Testing_report_OLDDD(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        Dim ColoumIndex As Integer

        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Unmoved Items"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Build_Report_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Price", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 200, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Eleven slots are declared, but only indexes 0 to 5 are cleared and filled for each
            ' row.
            Dim FooterArr(10) As String
            Dim tmpQuery As String
            Dim RawRs As New ADODB.Recordset
            Dim RawRs_MasterName As New ADODB.Recordset
            Dim DefaultGroup As Integer

            tmpQuery = "Select   Code,Name From Master1     Where MasterType=6 order by name"
            DefaultGroup = 0

            RawRs_MasterName = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)

            i = 1
            If RawRs_MasterName.RecordCount > 0 Then
                While RawRs_MasterName.EOF = False


                    If reportAbort = True Then
                        Exit While
                    End If

                    PrgressBar.Value = (i / RawRs_MasterName.RecordCount) * 100
                    i = i + 1


                    ' TOP 1 with Order By Date Desc returns at most one row, the closing position
                    ' as of ReportFilters(1).
                    RawRs = QueryExecutor.RunSqlQueryReturn(" Select   Top 1  BalQty,BalQtyAlt,BalQtySub,BalAmt,Price  From TB_StockLedger Where MasterCode1= " & RawRs_MasterName.Fields("code").Value & "  and Date<= " & FromDateConversion(CDate(ReportFilters.Item(1)), 0, False) & "     Order By Date Desc", 1)

                    If RawRs.RecordCount > 0 Then

                        ' Items whose latest balance quantity is 0 are skipped, and so are items
                        ' with no ledger row at all, because the RecordCount check above excludes
                        ' them.
                        If RawRs.Fields("BalQty").Value = 0 Then
                        Else


                            ' Because the query returns at most one row, this loop runs at most
                            ' once for each item.
                            While RawRs.EOF = False
                                FooterArr(0) = "" : FooterArr(1) = "" : FooterArr(2) = "" : FooterArr(3) = "" : FooterArr(4) = "" : FooterArr(5) = ""


                                ColoumIndex = 0
                                FooterArr(ColoumIndex) = RawRs_MasterName.Fields("name").Value
                                ColoumIndex = ColoumIndex + 1
                                FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("BalQty").Value, 2)
                                ' The three quantity columns and the amount are added into
                                ' Throw_Total_Footer indexes 1, 2, 3 and 5. The price at index 4
                                ' is shown but not totalled.
                                If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs.Fields("BalQty").Value), 2)
                                ColoumIndex = ColoumIndex + 1
                                FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("BalQtyAlt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs.Fields("BalQtyAlt").Value), 2)
                                ColoumIndex = ColoumIndex + 1
                                FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("BalQtySub").Value, 2)
                                If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs.Fields("BalQtySub").Value), 2)
                                ColoumIndex = ColoumIndex + 1
                                FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("Price").Value, 2)
                                ColoumIndex = ColoumIndex + 1
                                FooterArr(ColoumIndex) = Format_Number(RawRs.Fields("BalAmt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(ColoumIndex))) = 0 Then Throw_Total_Footer(ColoumIndex) = 0
                                Throw_Total_Footer(ColoumIndex) = Format_Number(Throw_Total_Footer(ColoumIndex) + CDbl(RawRs.Fields("BalAmt").Value), 2)
                                ColoumIndex = ColoumIndex + 1


                                Dim Item As ListViewItem
                                Item = New ListViewItem(FooterArr)
                                ' Unlike Testing_report, the name in the tag comes from
                                ' MasterData.MasterCode2Name for the item code.
                                Item.Tag = "TestingReport2" & ";" & MasterData.MasterCode2Name(RawRs_MasterName.Fields("code").Value) & ";" & ReportFilters.Item(1) & ";"
                                MastList.Items.Add(Item)

                                RawRs.MoveNext()
                            End While

                        End If

                    End If

                    RawRs_MasterName.MoveNext()
                End While
            End If
        End If
        ' As in Testing_report, reportAbort is left True, so the caller has to reset it before
        ' another report can add rows.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub



End Class
