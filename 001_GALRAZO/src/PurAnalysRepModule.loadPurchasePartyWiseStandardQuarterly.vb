' Fills a purchase report list view with one row per party, splitting each party's purchase
' quantity and amount into four quarters counted from the company's books-start month, plus
' totals. The method builds the list columns and header labels from the ReportFilters slots. It
' then runs one grouped SQL query over tran2 and tran1 and walks the ordered result once, adding
' up each party's totals across that party's month rows. A party's finished ListViewItem is added
' only when the next party code appears or the rows run out. The caller's Throw_Total_Footer array
' is kept as a running grand total across parties, and the shared reportAbort flag is checked
' before every row so a load can stop early.
Imports System.Resources
Imports System.Runtime
Imports System.Drawing.Printing
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Management
Imports GALRAZO.StringLiteralsControl_Sheet
Imports GALRAZO.StringLiteralsControl_NonSheet

Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Slots 0-2 hold the account filter, 3-5 the item filter
    ''' and 6-8 the MC filter. Slot 9 names the master1 column shown as the party name, slot 10
    ''' picks the quantity column that is summed, slot 11 is 'Y' to add a tax ID column, and slot 12
    ''' is 'Y' for quantity and amount pairs or 'N' for amounts only. ReportReload and
    ''' Throw_Total_Footer are ByRef, so the caller sees the reload flag and the grand totals
    ''' written here.
    ''' </summary>
    Public Sub loadPurchasePartyWiseStandardQuarterly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RecordCounter As Long

        ' When refresh is checked and an earlier call already loaded the report, the list is left
        ' as it is. The same end-of-run flags are set and the method returns without querying.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' This is set before any work, so with RefreshReport checked the next call takes the early
        ' return above.
        ReportReload = True
        LableHading.Text = "Standard - Quarterly"

        Dim duplicatecode As Object
        Dim grpstr As String
        Dim j As Integer

        Dim LoopCntr As Integer

        Dim MonthNames() As Object
        Dim MonthNo() As Object

        Dim ConFrom As Date

        Dim RS1 As ADODB.Recordset

        Dim QueryString As String

        Dim QueryParty As String

        Dim tradeOrder As String

        Dim Throw_Records() As String

        Dim FooterBase() As String

        ' ************************************************************************************************************
        ' **************************************    GROUP VALUES ARE PASSED IF CHOOSEN     ***************************
        ' ************************************************************************************************************
        grpstr = ""
        ' Group codes are resolved once here and used in the account condition of the query. For
        ' any other mode grpstr stays empty and is not read.
        If ReportFilters(0) = "GROUP" Then
            grpstr = GetAccountGroupCodes(ReportFilters(1), False)
        End If

        Dim tmpPrevcode As Long

        ' Column1total-Column4total are the quarter amounts and TotQtyCol1-TotQtyCol4 the quarter
        ' quantities of the current party. They are all reset when the party code changes.
        Dim Column1total As Double
        Dim Column2total As Double
        Dim Column3total As Double
        Dim Column4total As Double
        Dim TotQtyCol1 As Double
        Dim TotQtyCol2 As Double
        Dim TotQtyCol3 As Double
        Dim TotQtyCol4 As Double
        Dim TotalQuantity As Double
        Dim TotalAmount As Double

        ' Both items and columns are cleared, because the column set depends on filters 11 and 12
        ' and may differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call ClearAllFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ReDim MonthNames(12)
        ReDim MonthNo(12)

        ConFrom = Comp_BooksFrom

        ' MonthNo holds twelve consecutive month numbers starting at the books-start month. Every
        ' month 1-12 therefore appears exactly once, and each query row falls into exactly one
        ' quarter in the loop. For example, books starting in month 4 give 4, 5, ..., 12, 1, 2, 3,
        ' so months 4-6 form Q1 and months 1-3 form Q4.
        For LoopCntr = 0 To 11
            MonthNames(LoopCntr) = Mid(MonthName(Month(DateAdd(DateInterval.Month, LoopCntr, ConFrom))), 1, 3)
            MonthNo(LoopCntr) = Month(DateAdd(DateInterval.Month, LoopCntr, ConFrom))
        Next LoopCntr

        RS1 = New ADODB.Recordset

        ' Account Name is column 0 in every layout, matching Throw_Records(0).
        MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)

        ' The tax ID column header and the master1 column it reads, kept in QueryParty for the
        ' query, depend on the company date type and GST type. When filter 11 is not 'Y',
        ' QueryParty is never used.
        If ReportFilters(11) = "Y" Then

            If Comp_CompanyDateType = ApplicableCompanyDateType Then
                MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Left)
                QueryParty = " T12 "
            Else
                If Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    QueryParty = " T10 "
                Else
                    MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
                    QueryParty = " T15 "
                End If


            End If
        End If


        ' The column layout must match the cell slots filled in the loop. 'Y' gives a quantity and
        ' an amount column per quarter plus two totals, and 'N' gives one amount per quarter plus
        ' a total.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Q1 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
        ElseIf ReportFilters(12) = "N" Then
            MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)
        End If
        Call VSReset(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call loadColumnSetting("PurchasePartyWiseStandardQuarterly", MastList)

        ' 101 cells is more than any layout uses. Slots 0-13 are cleared for each party, which
        ' covers the widest layout (slots 0-11).
        Throw_Records = New String(100) {}

        ' Redrawing is suspended from here on. Both exits after this point call EndUpdate, so the
        ' list repaints whether the load finishes or is aborted.
        MastList.BeginUpdate()

        Dim lvi As New ListViewItem

        Call ClearAllFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Header texts mirror the three filter groups. A mode other than the four listed leaves
        ' its label unchanged.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected"
        End If

        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account : Selected"
        End If

        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If


        Lbl_Header5.Text = "Quaterly"

        ' The grouped query is wrapped in a derived table so its qty alias can be tested in the
        ' outer WHERE.
        QueryString = " select * from ( SELECT "

        ' The month must stay the first selected column. The loop reads it by position as
        ' Fields(0), so whether it has an alias does not matter to the loop.
        If Acc_Model = "Acc_Model" Then
            QueryString &= " month(tran2.dated)"
        Else
            QueryString &= " month(tran2.dated) as m"
        End If

        '11.01.2014
        QueryString = QueryString & ", sum(tran2.v151) AS amt, " & _
                                    " tran1.v1 as partycode , "

        ' Filter 10 picks which of three quantity columns is summed as qty. Both the outer WHERE
        ' and the loop read the qty name.
        If ReportFilters(10) = "Main" Then
            QueryString = QueryString & " sum(tran2.v145) AS qty, "
        ElseIf ReportFilters(10) = "Alternate" Then
            QueryString = QueryString & " sum(tran2.v146) AS qty, "
        ElseIf ReportFilters(10) = "Sub" Then
            QueryString = QueryString & " sum(tran2.v147) AS qty , "
        End If

        ' ReportFilters(9) names the master1 column shown as the party label. That label is also
        ' the first sort key of the final ORDER BY.
        QueryString = QueryString & " (select " & ReportFilters(9) & " from master1 where code = tran1.v1) AS party  "
        If ReportFilters(11) = "Y" Then
            QueryString = QueryString & ", (select " & QueryParty & " from master1 where code=tran1.v1) AS Gstin "
        End If

        QueryString &= " FROM tran2, tran1 "
        ' Only tran2 rows with vchtype 2 and trantype 1 are counted, each joined to its tran1 row
        ' by vchcode. tran1.v1 is the party code the report groups by.
        QueryString &= " WHERE tran2.vchcode=tran1.vchcode And tran2.vchtype=2 And tran2.trantype=1   " '11.01.2014

        If ReportFilters(0) = "ONE" Then
            ' Names are matched against name or alias. Single quotes are doubled, so a value such
            ' as A'B becomes A''B inside the SQL literal.
            QueryString = QueryString & " and tran1.v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(Convert.ToString(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(Convert.ToString(ReportFilters(2)), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The appended -1 keeps the IN list non-empty even when grpstr is an empty string.
            QueryString = QueryString & " and tran1.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & grpstr & " -1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
            ' ALL adds no condition, so every party in the joined rows is included.
            QueryString = QueryString & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' The selected account codes come from the shared TempSelectedAccount string and go
            ' into the IN list as they stand.
            QueryString = QueryString & " and tran1.v1 in (" & TempSelectedAccount & ") "
        End If


        ' The item filter has no ALL branch. ALL, like any other unmatched mode, adds no condition
        ' on mastercode1.
        If ReportFilters(3) = "ONE" Then
            QueryString = QueryString & "  and tran2.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(Convert.ToString(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(Convert.ToString(ReportFilters(5)), "'", "''") & "') ) "
        ElseIf ReportFilters(3) = "GROUP" Then
            QueryString = QueryString & " and tran2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodes(ReportFilters(4)) & "-1))  "
        ElseIf ReportFilters(3) = "SELECTED" Then
            QueryString = QueryString & " and tran2.mastercode1 in (" & TempSelectedItem & ")  "
        End If


        ' The MC filter works the same way on tran2.mastercode2, with -1 again closing the group
        ' IN list.
        If ReportFilters(6) = "ONE" Then
            QueryString = QueryString & " and  tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(Convert.ToString(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(Convert.ToString(ReportFilters(8)), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            QueryString = QueryString & " and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            QueryString = QueryString & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            QueryString = QueryString & " and tran2.mastercode2 in (" & TempSelectedMC & ") "
        End If


        ' One row comes back per party and calendar month number, carrying that month's summed
        ' amount and quantity.
        QueryString &= " GROUP BY tran1.v1, month(tran2.dated) "


        ' Months whose quantity sums to zero are dropped, even when their amount is not zero. The
        ' loop assumes all of a party's rows arrive one after another, and sorting by name, then
        ' code, is what keeps them adjacent.
        QueryString = QueryString & "   ) as v where qty<>0 ORDER BY party, partycode"


        ' RecordCount of the returned recordset is used as the row total for the progress bar.
        RS1 = AppGlobals.RunSqlQueryReturn(QueryString, 1)

        tradeOrder = ""
        ' tmpPrevcode starts at a sentinel value. While it holds the sentinel no finished item
        ' exists yet, so the first row starts a party without adding anything.
        tmpPrevcode = 999999999999999999
        duplicatecode = ""
        RecordCounter = 1

        ' With no rows, the loop and the final add are skipped, leaving the columns and headers
        ' but no items.
        If RS1.RecordCount <> 0 Then
            'Do while Loop to fetch the records one by one and assign to the columns in the List View
            Do While RS1.EOF <> True

                ' reportAbort is read before each row. Once it is True the load stops: rows
                ' already added stay in the list and the party being built is dropped. The end of
                ' this method also sets it True, so it must be False when a run starts, or the
                ' first row ends the load.
                If reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If

                ' RecordCounter starts at 1, so with 4 rows the bar shows 25, 50 and 75, then 100
                ' on the last row.
                PrgressBar.Value = CInt((RecordCounter / RS1.RecordCount) * 100)
                RecordCounter = RecordCounter + 1

                ' A new party code means the previous party's item, last rebuilt on that party's
                ' final row, is complete. It is added here, before all cells and totals are reset.
                If tmpPrevcode = 999999999999999999 Or tmpPrevcode <> RS1.Fields("partycode").Value Then

                    If tmpPrevcode <> 999999999999999999 Then
                        MastList.Items.Add(lvi)
                    End If

                    Throw_Records(0) = ""
                    Throw_Records(1) = ""
                    Throw_Records(2) = ""
                    Throw_Records(3) = ""
                    Throw_Records(4) = ""
                    Throw_Records(5) = ""
                    Throw_Records(6) = ""
                    Throw_Records(7) = ""
                    Throw_Records(8) = ""
                    Throw_Records(9) = ""
                    Throw_Records(10) = ""
                    Throw_Records(11) = ""
                    Throw_Records(12) = ""
                    Throw_Records(13) = ""

                    Column1total = 0.0
                    Column2total = 0.0
                    Column3total = 0.0
                    Column4total = 0.0
                    TotQtyCol1 = 0.0
                    TotQtyCol2 = 0.0
                    TotQtyCol3 = 0.0
                    TotQtyCol4 = 0.0
                    TotalQuantity = 0.0
                    TotalAmount = 0.0
                    ' FooterBase is a snapshot of the grand totals as they stood before this
                    ' party. Clone gives a separate array, so writing into Throw_Total_Footer does
                    ' not change the snapshot.
                    FooterBase = CType(Throw_Total_Footer.Clone(), String())
                End If

                ' Name and tax ID are read once per party, on its first row. Later rows of the
                ' same party keep them in slots 0 and 1.
                If tmpPrevcode <> RS1.Fields("partycode").Value Then
                    Throw_Records(0) = RS1.Fields("party").Value
                    If ReportFilters(11) = "Y" Then
                        Throw_Records(1) = RS1.Fields("Gstin").Value
                    End If
                End If

                ' Each row adds its quantity and amount to the quarter holding its month and to
                ' the party totals. Because the totals build up across the party's rows, the cells
                ' written below always show the party's figures so far.
                If RS1.Fields(0).Value = MonthNo(0) Or RS1.Fields(0).Value = MonthNo(1) Or RS1.Fields(0).Value = MonthNo(2) Then
                    TotQtyCol1 = TotQtyCol1 + RS1.Fields("qty").Value
                    Column1total = Column1total + RS1.Fields("amt").Value
                    TotalQuantity = TotalQuantity + RS1.Fields("qty").Value
                    TotalAmount = TotalAmount + RS1.Fields("amt").Value
                ElseIf RS1.Fields(0).Value = MonthNo(3) Or RS1.Fields(0).Value = MonthNo(4) Or RS1.Fields(0).Value = MonthNo(5) Then
                    TotQtyCol2 = TotQtyCol2 + RS1.Fields("qty").Value
                    Column2total = Column2total + RS1.Fields("amt").Value
                    TotalQuantity = TotalQuantity + RS1.Fields("qty").Value
                    TotalAmount = TotalAmount + RS1.Fields("amt").Value
                ElseIf RS1.Fields(0).Value = MonthNo(6) Or RS1.Fields(0).Value = MonthNo(7) Or RS1.Fields(0).Value = MonthNo(8) Then
                    TotQtyCol3 = TotQtyCol3 + RS1.Fields("qty").Value
                    Column3total = Column3total + RS1.Fields("amt").Value
                    TotalQuantity = TotalQuantity + RS1.Fields("qty").Value
                    TotalAmount = TotalAmount + RS1.Fields("amt").Value
                ElseIf RS1.Fields(0).Value = MonthNo(9) Or RS1.Fields(0).Value = MonthNo(10) Or RS1.Fields(0).Value = MonthNo(11) Then
                    TotQtyCol4 = TotQtyCol4 + RS1.Fields("qty").Value
                    Column4total = Column4total + RS1.Fields("amt").Value
                    TotalQuantity = TotalQuantity + RS1.Fields("qty").Value
                    TotalAmount = TotalAmount + RS1.Fields("amt").Value
                End If

                ' Each layout maps the totals to different cell slots. N/N: Q1-Q4 in 1-4, total in
                ' 5. N/Y: quantity and amount pairs in 1-8, totals in 9-10. Y/N and Y/Y are the
                ' same shifted one slot right for the tax ID. A zero total leaves its cell blank
                ' rather than "0.00".
                ' The footer is rebuilt from its value before this party plus the party's running totals.
                Array.Copy(FooterBase, Throw_Total_Footer, FooterBase.Length)
                ' Restoring from FooterBase first stops double counting when a party has several
                ' rows. Example: footer slot 1 holds 100.00 before the party. Its first Q1 row of
                ' 10 gives 100 + 10 = 110.00. Its second Q1 row of 20 restores 100 and adds the
                ' running 30, giving 130.00 rather than 140.00.
                If ReportFilters(11) = "N" And ReportFilters(12) = "N" Then
                    If Column1total <> 0.0 Then
                        Throw_Records(1) = FormatDecimal(Column1total, 2)
                        ' A blank footer slot is treated as 0, so the Double conversion below has
                        ' a number to read.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = CStr(0)
                        End If
                        ' The footer stores formatted text, so each update converts it back to
                        ' Double, adds, and formats again to two decimals.
                        Throw_Total_Footer(1) = FormatDecimal(CType(Throw_Total_Footer(1), Double) + Column1total, 2)
                    End If

                    If Column2total <> 0.0 Then
                        Throw_Records(2) = FormatDecimal(Column2total, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = CStr(0)
                        End If
                        Throw_Total_Footer(2) = FormatDecimal(CType(Throw_Total_Footer(2), Double) + Column2total, 2)
                    End If

                    If Column3total <> 0.0 Then
                        Throw_Records(3) = FormatDecimal(Column3total, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = CStr(0)
                        End If
                        Throw_Total_Footer(3) = FormatDecimal(CType(Throw_Total_Footer(3), Double) + Column3total, 2)
                    End If

                    If Column4total <> 0.0 Then
                        Throw_Records(4) = FormatDecimal(Column4total, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = CStr(0)
                        End If
                        Throw_Total_Footer(4) = FormatDecimal(CType(Throw_Total_Footer(4), Double) + Column4total, 2)
                    End If

                    ' TotalAmount is the sum of this party's four quarter amounts, so slot 5
                    ' equals slots 1-4 added together.
                    If TotalAmount <> 0.0 Then
                        Throw_Records(5) = FormatDecimal(TotalAmount, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = CStr(0)
                        End If
                        Throw_Total_Footer(5) = FormatDecimal(CType(Throw_Total_Footer(5), Double) + TotalAmount, 2)
                    End If
                ElseIf ReportFilters(11) = "N" And ReportFilters(12) = "Y" Then
                    If TotQtyCol1 <> 0.0 Then
                        Throw_Records(1) = FormatDecimal(TotQtyCol1, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = CStr(0)
                        End If
                        Throw_Total_Footer(1) = FormatDecimal(CType(Throw_Total_Footer(1), Double) + TotQtyCol1, 2)
                    End If

                    If Column1total <> 0.0 Then
                        Throw_Records(2) = FormatDecimal(Column1total, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = CStr(0)
                        End If
                        Throw_Total_Footer(2) = FormatDecimal(CType(Throw_Total_Footer(2), Double) + Column1total, 2)
                    End If

                    If TotQtyCol2 <> 0.0 Then
                        Throw_Records(3) = FormatDecimal(TotQtyCol2, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = CStr(0)
                        End If
                        Throw_Total_Footer(3) = FormatDecimal(CType(Throw_Total_Footer(3), Double) + TotQtyCol2, 2)
                    End If

                    If Column2total <> 0.0 Then
                        Throw_Records(4) = FormatDecimal(Column2total, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = CStr(0)
                        End If
                        Throw_Total_Footer(4) = FormatDecimal(CType(Throw_Total_Footer(4), Double) + Column2total, 2)
                    End If

                    If TotQtyCol3 <> 0.0 Then
                        Throw_Records(5) = FormatDecimal(TotQtyCol3, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = CStr(0)
                        End If
                        Throw_Total_Footer(5) = FormatDecimal(CType(Throw_Total_Footer(5), Double) + TotQtyCol3, 2)
                    End If

                    If Column3total <> 0.0 Then
                        Throw_Records(6) = FormatDecimal(Column3total, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = CStr(0)
                        End If
                        Throw_Total_Footer(6) = FormatDecimal(CType(Throw_Total_Footer(6), Double) + Column3total, 2)
                    End If

                    If TotQtyCol4 <> 0.0 Then
                        Throw_Records(7) = FormatDecimal(TotQtyCol4, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = CStr(0)
                        End If
                        Throw_Total_Footer(7) = FormatDecimal(CType(Throw_Total_Footer(7), Double) + TotQtyCol4, 2)
                    End If

                    If Column4total <> 0.0 Then
                        Throw_Records(8) = FormatDecimal(Column4total, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = CStr(0)
                        End If
                        Throw_Total_Footer(8) = FormatDecimal(CType(Throw_Total_Footer(8), Double) + Column4total, 2)
                    End If

                    ' TotalQuantity sums every quarter's quantity, so slot 9 matches slots 1, 3, 5
                    ' and 7 added together.
                    If TotalQuantity <> 0.0 Then
                        Throw_Records(9) = FormatDecimal(TotalQuantity, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                            Throw_Total_Footer(9) = CStr(0)
                        End If
                        Throw_Total_Footer(9) = FormatDecimal(CType(Throw_Total_Footer(9), Double) + TotalQuantity, 2)
                    End If

                    If TotalAmount <> 0.0 Then
                        Throw_Records(10) = FormatDecimal(TotalAmount, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                            Throw_Total_Footer(10) = CStr(0)
                        End If
                        Throw_Total_Footer(10) = FormatDecimal(CType(Throw_Total_Footer(10), Double) + TotalAmount, 2)
                    End If

                ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "N" Then
                    ' include gstin no
                    If Column1total <> 0.0 Then
                        Throw_Records(2) = FormatDecimal(Column1total, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = CStr(0)
                        End If
                        Throw_Total_Footer(2) = FormatDecimal(CType(Throw_Total_Footer(2), Double) + Column1total, 2)
                    End If

                    If Column2total <> 0.0 Then
                        Throw_Records(3) = FormatDecimal(Column2total, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = CStr(0)
                        End If
                        Throw_Total_Footer(3) = FormatDecimal(CType(Throw_Total_Footer(3), Double) + Column2total, 2)
                    End If

                    If Column3total <> 0.0 Then
                        Throw_Records(4) = FormatDecimal(Column3total, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = CStr(0)
                        End If
                        Throw_Total_Footer(4) = FormatDecimal(CType(Throw_Total_Footer(4), Double) + Column3total, 2)
                    End If

                    If Column4total <> 0.0 Then
                        Throw_Records(5) = FormatDecimal(Column4total, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = CStr(0)
                        End If
                        Throw_Total_Footer(5) = FormatDecimal(CType(Throw_Total_Footer(5), Double) + Column4total, 2)
                    End If

                    If TotalAmount <> 0.0 Then
                        Throw_Records(6) = FormatDecimal(TotalAmount, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = CStr(0)
                        End If
                        Throw_Total_Footer(6) = FormatDecimal(CType(Throw_Total_Footer(6), Double) + TotalAmount, 2)
                    End If
                ElseIf ReportFilters(11) = "Y" And ReportFilters(12) = "Y" Then

                    ' Slot 1 already holds the tax ID from the party's first row, so the quantity
                    ' and amount pairs start at slot 2.
                    If TotQtyCol1 <> 0.0 Then
                        Throw_Records(2) = FormatDecimal(TotQtyCol1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = CStr(0)
                        End If
                        Throw_Total_Footer(2) = FormatDecimal(CType(Throw_Total_Footer(2), Double) + TotQtyCol1, 2)
                    End If

                    If Column1total <> 0.0 Then
                        Throw_Records(3) = FormatDecimal(Column1total, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = CStr(0)
                        End If
                        Throw_Total_Footer(3) = FormatDecimal(CType(Throw_Total_Footer(3), Double) + Column1total, 2)
                    End If

                    If TotQtyCol2 <> 0.0 Then
                        Throw_Records(4) = FormatDecimal(TotQtyCol2, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = CStr(0)
                        End If
                        Throw_Total_Footer(4) = FormatDecimal(CType(Throw_Total_Footer(4), Double) + TotQtyCol2, 2)
                    End If

                    If Column2total <> 0.0 Then
                        Throw_Records(5) = FormatDecimal(Column2total, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = CStr(0)
                        End If
                        Throw_Total_Footer(5) = FormatDecimal(CType(Throw_Total_Footer(5), Double) + Column2total, 2)
                    End If

                    If TotQtyCol3 <> 0.0 Then
                        Throw_Records(6) = FormatDecimal(TotQtyCol3, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = CStr(0)
                        End If
                        Throw_Total_Footer(6) = FormatDecimal(CType(Throw_Total_Footer(6), Double) + TotQtyCol3, 2)
                    End If

                    If Column3total <> 0.0 Then
                        Throw_Records(7) = FormatDecimal(Column3total, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = CStr(0)
                        End If
                        Throw_Total_Footer(7) = FormatDecimal(CType(Throw_Total_Footer(7), Double) + Column3total, 2)
                    End If

                    If TotQtyCol4 <> 0.0 Then
                        Throw_Records(8) = FormatDecimal(TotQtyCol4, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = CStr(0)
                        End If
                        Throw_Total_Footer(8) = FormatDecimal(CType(Throw_Total_Footer(8), Double) + TotQtyCol4, 2)
                    End If

                    If Column4total <> 0.0 Then
                        Throw_Records(9) = FormatDecimal(Column4total, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                            Throw_Total_Footer(9) = CStr(0)
                        End If
                        Throw_Total_Footer(9) = FormatDecimal(CType(Throw_Total_Footer(9), Double) + Column4total, 2)
                    End If

                    If TotalQuantity <> 0.0 Then
                        Throw_Records(10) = FormatDecimal(TotalQuantity, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                            Throw_Total_Footer(10) = CStr(0)
                        End If
                        Throw_Total_Footer(10) = FormatDecimal(CType(Throw_Total_Footer(10), Double) + TotalQuantity, 2)
                    End If

                    ' Slot 11 is the highest cell any layout fills, still inside the 0-13 range
                    ' cleared for each party.
                    If TotalAmount <> 0.0 Then
                        Throw_Records(11) = FormatDecimal(TotalAmount, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                            Throw_Total_Footer(11) = CStr(0)
                        End If
                        Throw_Total_Footer(11) = FormatDecimal(CType(Throw_Total_Footer(11), Double) + TotalAmount, 2)
                    End If
                End If

                Call addItemMaxCharcter(MastList, Throw_Records, 0, 1, 1, 1, RS1.Fields("partycode").Value)


                ' The item is rebuilt from the current cells on every row. Only the one built on a
                ' party's last row, which carries the complete totals, is added at the next party
                ' change or after the loop.
                lvi = New ListViewItem(Throw_Records)
                ' The tag is a semicolon-separated string: a fixed type word, the party name
                ' looked up from its code, then ReportFilters from index 3 onward. Split on ';',
                ' the filter at index j sits at position j - 1.
                lvi.Tag = "PartyPurchaseTrans;" & AppGlobals.MasterCode2Name(RS1.Fields("partycode").Value) & ";"
                For j = 3 To ReportFilters.Count - 1
                    lvi.Tag = lvi.Tag & ReportFilters(j) & ";"
                Next j

                ' tmpPrevcode now holds this row's party, so the next row can detect a party
                ' change.
                tmpPrevcode = RS1.Fields("partycode").Value

                If tmpPrevcode = 999999999999999999 Or tmpPrevcode <> RS1.Fields("partycode").Value Then
                    MastList.Items.Add(lvi)
                End If
                RS1.MoveNext()

            Loop

            ' Adds the last party's item, which no later party change could add.
            MastList.Items.Add(lvi)

        End If

        ' The end-of-run flags match the early-return path: reportAbort is left True and the
        ' progress bar hidden, and DoEvents lets the form repaint before returning.
        MastList.EndUpdate()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
