Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class MixReport

    ''' <summary>
    ''' Fills MastList with one row per party and leaves the column totals in Throw_Total_Footer,
    ''' whose index k matches list column k: 1 to 5 in the amount-only layout, 1 to 10 in the
    ''' quantity-and-amount layout. ReportFilters is read by position: 0 is the MC filter flag, 1
    ''' the MC name, 3 the layout flag and 4 the group name. Throw_Total_Footer must hold at least
    ''' 11 entries for the quantity-and-amount layout, since index 10 is written.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardQuarterly2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Acc_Name is a private property of MixReport; it is read through this reference when the
        ' per-party query is built.
        Dim gs As MixReport = Me
        ' Supplies the group and MC code lists for both queries and the party name stored in each
        ' row's Tag.
        Dim AccountMaster As GALRAZO.MasterService = AppGlobals.MasterData
        ' Row counter for the progress bar; it starts at 1, so the party about to be drawn is
        ' already counted when the bar is set.
        Dim bki As Long
        ' CreditProject to CreditProject3 collect the quarter quantities (from the qty column) and
        ' DebitProject to DebitProject3 the quarter amounts (from amt), quarters 1 to 4 in that
        ' order.
        Dim CreditProject, DebitProject As Double
        Dim CreditProject1, DebitProject1, CreditProject2, DebitProject2, CreditProject3, DebitProject3 As Double
        ' Year totals across all four quarters: Tot_CreditProject for quantity, Tot_DebitProject
        ' for amount.
        Dim Tot_CreditProject, Tot_DebitProject As Double
        ' Code of the party whose row was built last; it starts at 0, so the first party differs
        ' from it (unless its code is 0) and gets a fresh row buffer.
        Dim mcode As Long
        ' A call made while RefreshReport is ticked and ReportReload is already True does no work:
        ' it only sets the shared flags and hides the bar, leaving the list as it was. With the
        ' box unticked, or on the first run, the report is rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

            ' The jump passes the declarations of both recordsets, so at EndLn they are still
            ' Nothing and the IsNot Nothing tests there skip the closes.
            GoTo EndLn
        End If
        ' Set before any work and passed ByRef, so the caller's flag is already True once the list
        ' is filled; a later call with RefreshReport ticked then takes the early exit above.
        ReportReload = True
        ' The title is written before any query runs, so it shows even when no party qualifies.
        LableHading.Text = "Standard - Quarterly"
        ' Columns are cleared as well as items because the two layouts have different column
        ' counts (11 or 6), and a rerun may switch between them.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim Month1(12) As Object
        Dim MonthNo(12) As Object
        Dim BookStartsFrom As DateTime
        ' The books start sets both the query window and where quarter 1 begins; quarters in this
        ' report follow the books year, not the calendar year.
        BookStartsFrom = AppGlobals.Comp_BooksFrom
        For i As Integer = 0 To 11
            Month1(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, BookStartsFrom))), 1, 3)
            ' MonthNo(i) is the calendar month number i months after the books start. With books
            ' starting in April, MonthNo(0) to MonthNo(11) are 4,5,6,7,8,9,10,11,12,1,2,3, so
            ' quarter 1 is April to June and quarter 4 is January to March.
            MonthNo(i) = Month(DateAdd(DateInterval.Month, i, BookStartsFrom))
        Next

        ' One recordset variable serves every party; it is closed before each reassignment and
        ' once more at EndLn.
        Dim LedgLed As New ADODB.Recordset
        ' Column 0 holds the party name in both layouts; figure columns start at index 1, matching
        ' the text1 slots and the footer indices.
        MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)


        ' A layout flag of "Y" gives Account Name plus quantity and amount per quarter and for the
        ' year (11 columns); "N" gives amounts only (6 columns). Any other value adds no figure
        ' columns, and no figure cells are written further down, so rows carry the name alone.
        If ReportFilters.Item(3) = "Y" Then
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
        ElseIf ReportFilters.Item(3) = "N" Then
            ' Amount-only layout: one column per quarter and a year total, filled from text1 slots
            ' 1 to 5.
            MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)
        End If

        ' Details view is needed for the column headers and sub-items added here to show as a
        ' grid.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called once every column exists, so the saved widths meet the finished column set of
        ' whichever layout was chosen.
        acname("PurchasePartyGroupWiseStandardQuarterly2", MastList)
        ' Row buffer: slot k becomes column k. Slots 0 to 13 are blanked on each new party; the
        ' quantity-and-amount layout uses 0 to 10 and the amount-only layout 0 to 5.
        Dim text1(100) As String
        Dim fs As System.Windows.Forms.ListViewItem
        ' A placeholder only; a new item is built from text1 for every party.
        fs = New System.Windows.Forms.ListViewItem

        ' Runs again after the column setup, just before the two header labels below are written.
        ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' With the MC filter on, the header names the MC from ReportFilters(1); otherwise it says
        ' ALL MCs. The same flag decides whether the per-party query gets a mastercode2 condition,
        ' so header and figures agree.
        If ReportFilters.Item(0) = "Y" Then
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(4) & " , MC : " & ReportFilters.Item(1)
        Else
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(4) & " , ALL MCs"
        End If

        ' Fixed text; Lbl_Header4 and Lbl_Header5 are the only header labels this report writes.
        Lbl_Header5.Text = "Quaterly"

        ' Parties are masters of type 2 under the group list for ReportFilters(4) whose code
        ' occurs as v150 on any tran2 row with trantype 1 and vchtype 2 or 10. This subquery has
        ' no date or MC condition, so a party with such rows only outside the books year, or only
        ' in other MCs, is still listed but gets blank figures.
        Dim SourceSql As String = "select code,name from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (2,10)) and parentgrp in (" & AccountMaster.MasterName2Code(ReportFilters.Item(4), 1, 0) & ")"
        Dim Sourcerecord As New ADODB.Recordset
        ' The parties come back as an ADODB recordset that is walked row by row and closed at
        ' EndLn.
        Sourcerecord = QueryExecutor.RunSqlQueryReturn(SourceSql, 1)
        bki = 1
        ' ADO reports -1 when it cannot count rows; that also fails this test, and the report then
        ' stays empty.
        If Sourcerecord.RecordCount > 0 Then
            While Not Sourcerecord.EOF
                ' Pending UI messages run before the abort flag is read, so a change made by a
                ' handler during this call is seen on the same row.
                System.Windows.Forms.Application.DoEvents()
                ' Nothing in this method sets reportAbort to False, and every exit sets it True,
                ' so the caller must clear it before each run or the report stops before drawing
                ' its first party.
                If AppGlobals.reportAbort = True Then
                    GoTo EndLn
                End If

                ' With 3 parties the bar goes 1/3*100 = 33.3, shown as 33, then 66.7, shown as 67,
                ' then 100; the Double is converted to the Integer Value implicitly under Option
                ' Strict Off, with rounding.
                PrgressBar.Value = ((bki / Sourcerecord.RecordCount) * 100)
                bki = bki + 1


                ' mcode holds the previous party's code here. A change of code blanks the row
                ' buffer and every quarter and year sum, so no figure carries from one party's row
                ' into the next.
                If mcode = 999999999999999999 Or mcode <> Sourcerecord.Fields("code").Value Then
                    text1(0) = ""
                    text1(1) = ""
                    text1(2) = ""
                    text1(3) = ""
                    text1(4) = ""
                    text1(5) = ""
                    text1(6) = ""
                    text1(7) = ""
                    text1(8) = ""
                    text1(9) = ""
                    text1(10) = ""
                    text1(11) = ""
                    text1(12) = ""
                    text1(13) = ""

                    CreditProject = 0 : DebitProject = 0
                    CreditProject1 = 0 : DebitProject1 = 0
                    CreditProject2 = 0 : DebitProject2 = 0
                    CreditProject3 = 0 : DebitProject3 = 0
                    Tot_CreditProject = 0 : Tot_DebitProject = 0
                End If

                ' Slot 0, the Account Name column, takes the name from the source query, not from
                ' MasterCode2Name as the Tag does.
                If mcode <> Sourcerecord.Fields("code").Value Then
                    text1(0) = Sourcerecord.Fields("name").Value
                End If


                ' The per-party query sums purchase rows by calendar month of the twelve months
                ' from BookStartsFrom, so a month holds the books year's only. Under Acc_Model the
                ' month column is left unnamed, so it is read by position as Fields(0) in both
                ' forms. The outer filter v.qty<>0 drops months whose net quantity is zero, so
                ' their amount is not counted either.
                Dim rs As String = "select * from(select "
                If gs.Acc_Name = "Acc_Model" Then
                    rs = rs & " month(tran2.dated)"
                Else
                    rs = rs & " month(tran2.dated) as m"
                End If
                ' CLng makes the code a whole-number literal in the SQL text; a code of 1234
                ' yields 1234 in both subselects and v150=1234 in the where clause.
                rs = rs & ", sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & CLng(Sourcerecord.Fields("code").Value) & "))as party,"
                rs = rs & "(select code from master1 as m where m.code in (" & CLng(Sourcerecord.Fields("code").Value) & "))as partycode "
                ' The two ? markers are filled in order by RunParamQuery. The window is twelve
                ' months long and excludes its end, so with a books start on the first of a month
                ' each month number comes from one month only; a mid-month start puts days of the
                ' start month from both ends of the window into the one group for that month
                ' number, and both count in quarter 1.
                rs = rs & "from tran2 where vchtype in (2,10) and v150=" & CLng(Sourcerecord.Fields("code").Value) & " and trantype=1 and tran2.dated >= ? and tran2.dated < ? "
                ' mastercode2 is limited to the list MasterName2Code returns for the MC name in
                ' ReportFilters(1); without the flag, rows of every MC count.
                If ReportFilters.Item(0) = "Y" Then
                    rs = rs & _
                    "  and mastercode2 in (" & _
                    AccountMaster.MasterName2Code(ReportFilters.Item(1), 11, 0) & _
                        ")"
                End If
                rs = rs & " group by month(tran2.dated)) as v where v.qty<>0"
                ' Each party reuses LedgLed, so the previous party's recordset is closed before
                ' the variable takes the new one.
                If LedgLed.State = ADODB.ObjectStateEnum.adStateOpen Then LedgLed.Close()
                LedgLed = AccountingVoucherUDT.RunParamQuery(rs, New Object() {BookStartsFrom, DateAdd(DateInterval.Month, 12, BookStartsFrom)})

                Dim month As String = ""
                mcode = 999999999999999999
                Dim ChkMName As Object = ""
                ' A party with no qualifying month rows leaves all sums at zero, so its figure
                ' cells stay blank.
                If LedgLed.RecordCount <> 0 Then
                    While Not LedgLed.EOF
                        ' The abort flag is also checked between month rows, so an abort can leave
                        ' the current party without a row.
                        If AppGlobals.reportAbort = True Then
                            GoTo EndLn
                        End If

                        'check month wise amount
                        If (LedgLed.Fields(0).Value = MonthNo(0) Or LedgLed.Fields(0).Value = MonthNo(1) Or LedgLed.Fields(0).Value = MonthNo(2)) Then
                            ' In all four branches qty feeds the CreditProject sums and amt the
                            ' DebitProject sums.
                            CreditProject = CreditProject + LedgLed.Fields("qty").Value
                            DebitProject = DebitProject + LedgLed.Fields("amt").Value
                            ' Each matched month adds to the year totals too, so Tot_CreditProject
                            ' and Tot_DebitProject equal the sums of the four quarters.
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        ElseIf (LedgLed.Fields(0).Value = MonthNo(3) Or LedgLed.Fields(0).Value = MonthNo(4) Or LedgLed.Fields(0).Value = MonthNo(5)) Then
                            CreditProject1 = CreditProject1 + LedgLed.Fields("qty").Value
                            DebitProject1 = DebitProject1 + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        ElseIf (LedgLed.Fields(0).Value = MonthNo(6) Or LedgLed.Fields(0).Value = MonthNo(7) Or LedgLed.Fields(0).Value = MonthNo(8)) Then
                            CreditProject2 = CreditProject2 + LedgLed.Fields("qty").Value
                            DebitProject2 = DebitProject2 + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        ElseIf (LedgLed.Fields(0).Value = MonthNo(9) Or LedgLed.Fields(0).Value = MonthNo(10) Or LedgLed.Fields(0).Value = MonthNo(11)) Then
                            CreditProject3 = CreditProject3 + LedgLed.Fields("qty").Value
                            DebitProject3 = DebitProject3 + LedgLed.Fields("amt").Value
                            Tot_CreditProject = Tot_CreditProject + LedgLed.Fields("qty").Value
                            Tot_DebitProject = Tot_DebitProject + LedgLed.Fields("amt").Value
                        End If


                        LedgLed.MoveNext()
                    End While
                End If

                ' Amount-only layout: slots 1 to 4 take the quarter amounts and slot 5 the year
                ' amount; the quantities are summed but not shown.
                If ReportFilters.Item(3) = "N" Then
                    ' A zero sum leaves its cell blank and its footer total unchanged.
                    If DebitProject <> 0 Then
                        text1(1) = g(DebitProject, 2)
                        ' A blank footer entry is seeded with 0 first: under Option Strict Off the
                        ' + below converts the footer text to Double, and a blank string would
                        ' fail that conversion.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        ' The footer keeps the text g returned last time, which is read back as a
                        ' number here. If the footer holds 100 and this party's quarter 1 amount
                        ' is 50, the entry becomes g(150, 2).
                        Throw_Total_Footer(1) = g(Throw_Total_Footer(1) + DebitProject, 2)
                    End If
                    If DebitProject1 <> 0 Then
                        text1(2) = g(DebitProject1, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = g(Throw_Total_Footer(2) + DebitProject1, 2)
                    End If
                    If DebitProject2 <> 0 Then
                        text1(3) = g(DebitProject2, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = g(Throw_Total_Footer(3) + DebitProject2, 2)
                    End If
                    If DebitProject3 <> 0 Then
                        text1(4) = g(DebitProject3, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = g(Throw_Total_Footer(4) + DebitProject3, 2)
                    End If

                    ' The column 5 footer sums the parties' year amounts.
                    If Tot_DebitProject <> 0 Then
                        text1(5) = g(Tot_DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = g(Throw_Total_Footer(5) + Tot_DebitProject, 2)
                    End If



                ElseIf ReportFilters.Item(3) = "Y" Then
                    ' Quantity-and-amount layout: quarter k's quantity goes to slot 2k-1 and its
                    ' amount to slot 2k, so quarter 3 uses slots 5 and 6; the year totals take
                    ' slots 9 and 10. Each footer index is the slot it sits under.
                    If CreditProject <> 0 Then
                        text1(1) = g(CreditProject, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                            Throw_Total_Footer(1) = 0
                        End If
                        Throw_Total_Footer(1) = g(Throw_Total_Footer(1) + CreditProject, 2)
                    End If
                    If DebitProject <> 0 Then
                        text1(2) = g(DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = g(Throw_Total_Footer(2) + DebitProject, 2)
                    End If
                    If CreditProject1 <> 0 Then
                        text1(3) = g(CreditProject1, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = g(Throw_Total_Footer(3) + CreditProject1, 2)
                    End If
                    If DebitProject1 <> 0 Then
                        text1(4) = g(DebitProject1, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = g(Throw_Total_Footer(4) + DebitProject1, 2)
                    End If
                    If CreditProject2 <> 0 Then
                        text1(5) = g(CreditProject2, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = g(Throw_Total_Footer(5) + CreditProject2, 2)
                    End If
                    If DebitProject2 <> 0 Then
                        text1(6) = g(DebitProject2, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = g(Throw_Total_Footer(6) + DebitProject2, 2)
                    End If
                    If CreditProject3 <> 0 Then
                        text1(7) = g(CreditProject3, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = g(Throw_Total_Footer(7) + CreditProject3, 2)
                    End If
                    If DebitProject3 <> 0 Then
                        text1(8) = g(DebitProject3, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                            Throw_Total_Footer(8) = 0
                        End If
                        Throw_Total_Footer(8) = g(Throw_Total_Footer(8) + DebitProject3, 2)
                    End If
                    ' The year quantity uses the same zero test as the quarters, so a party whose
                    ' quarter quantities cancel out, such as +5 in one quarter and -5 in another,
                    ' shows a blank total quantity.
                    If Tot_CreditProject <> 0 Then
                        text1(9) = g(Tot_CreditProject, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                            Throw_Total_Footer(9) = 0
                        End If
                        Throw_Total_Footer(9) = g(Throw_Total_Footer(9) + Tot_CreditProject, 2)
                    End If
                    If Tot_DebitProject <> 0 Then
                        text1(10) = g(Tot_DebitProject, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                            Throw_Total_Footer(10) = 0
                        End If
                        Throw_Total_Footer(10) = g(Throw_Total_Footer(10) + Tot_DebitProject, 2)
                    End If
                End If

                ' The ListViewItem constructor makes a sub-item from each string, so blanking
                ' text1 for the next party does not change this row.
                fs = New System.Windows.Forms.ListViewItem(text1)
                ' Fields split on ; come in fixed places: 0 the literal PartyPurchaseTrans, 1 the
                ' party name from MasterCode2Name, 2 ALL, 5 ONE, 7 the MC name from
                ' ReportFilters(1) even when the MC filter is off, then Name, Main, Y and Y at 8
                ' to 11; fields 3, 4, 6 and a trailing 12 are empty.
                fs.Tag = "PartyPurchaseTrans" & ";" & AccountMaster.MasterCode2Name(Sourcerecord.Fields("code").Value) & ";" & "ALL" & ";" & ";" & ";" & "ONE" & ";" & ";" & ReportFilters.Item(1) & ";" & "Name" & ";" & "Main" & ";" & "Y" & ";" & "Y" & ";"

                ' Recorded so that the next party's row buffer is reset only if its code differs.
                mcode = Sourcerecord.Fields("code").Value
                If mcode = 999999999999999999 Or mcode <> Sourcerecord.Fields("code").Value Then
                    MastList.Items.Add(fs)
                End If

                ' Each party gets a row whether or not any figure was written; one whose months
                ' all net to zero quantity, or fall outside the window, shows its name only.
                MastList.Items.Add(fs)
                Sourcerecord.MoveNext()
            End While
        End If

' Reached on the refresh early exit, on an abort and after the last party; the steps below run in
' all three cases.
EndLn:
        ' Closes only what is open; on the early exit both variables are still Nothing.
        If LedgLed IsNot Nothing AndAlso LedgLed.State = ADODB.ObjectStateEnum.adStateOpen Then LedgLed.Close()
        If Sourcerecord IsNot Nothing AndAlso Sourcerecord.State = ADODB.ObjectStateEnum.adStateOpen Then Sourcerecord.Close()
        ' Both shared flags are left True on every exit.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the UI process the hidden bar before control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub


#Region "The names this class's report files call the shared helpers by"
    ' Company date type names compared with Comp_CompanyDateType: the alternative (Nepali) date type.
    Private Const A_D As String = CompanyDateTypeAD
    ''' <summary>
    ''' Each of these constants holds CompanyDateTypeAD, so comparing a value with any of them is
    ''' the same test; they differ only in name.
    ''' </summary>
    Private Const ApplicationDateTypeEnglish As String = CompanyDateTypeAD
    Private Const BindingDate As String = CompanyDateTypeAD
    Private Const BS As String = CompanyDateTypeAD
    Private Const CalanderTypeC As String = CompanyDateTypeAD
    Private Const candt As String = CompanyDateTypeAD
    Private Const CMPDateTypeBS As String = CompanyDateTypeAD
    Private Const CmpDaTy1 As String = CompanyDateTypeAD
    Private Const Comp_AD As String = CompanyDateTypeAD
    Private Const Comp_DDMMMYYYY As String = CompanyDateTypeAD
    Private Const comp_EngDateType As String = CompanyDateTypeAD
    Private Const Company_Mix As String = CompanyDateTypeAD
    Private Const CompanyDateTypeMonth As String = CompanyDateTypeAD
    Private Const CompanyTypeDatabase As String = CompanyDateTypeAD
    Private Const CompDate_Computer As String = CompanyDateTypeAD
    Private Const CompDateTypeBE As String = CompanyDateTypeAD
    Private Const compDT_Financial As String = CompanyDateTypeAD
    Private Const compFinYear As String = CompanyDateTypeAD
    Private Const CompListCode_DateType As String = CompanyDateTypeAD
    Private Const compShortCalender As String = CompanyDateTypeAD
    Private Const CONS_englishDate As String = CompanyDateTypeAD
    Private Const ConvertDateType As String = CompanyDateTypeAD
    Private Const DateFormatMDY As String = CompanyDateTypeAD
    Private Const DateType_Au As String = CompanyDateTypeAD
    Private Const DateType_Gregg As String = CompanyDateTypeAD
    Private Const DateType_Multi As String = CompanyDateTypeAD
    Private Const DateTypeMild As String = CompanyDateTypeAD
    Private Const DateTypeNone As String = CompanyDateTypeAD
    Private Const DateTypeNormal As String = CompanyDateTypeAD
    Private Const DefCompDatesymbol As String = CompanyDateTypeAD
    Private Const DenDateType As String = CompanyDateTypeAD
    Private Const EnglishDateText As String = CompanyDateTypeAD
    Private Const Entry_Format As String = CompanyDateTypeAD
    Private Const Finyear As String = CompanyDateTypeAD
    Private Const g_apr_mar As String = CompanyDateTypeAD
    Private Const G_GSTDate As String = CompanyDateTypeAD
    Private Const gblBikramSambat As String = CompanyDateTypeAD
    Private Const gRoman_BooksFrom_CurrentPeriod_Date As String = CompanyDateTypeAD
    Private Const HijriDate As String = CompanyDateTypeAD
    Private Const LibDateType As String = CompanyDateTypeAD
    Private Const M_EngDate As String = CompanyDateTypeAD
    Private Const M_MITI As String = CompanyDateTypeAD
    Private Const MIX_DATE_FORMAT As String = CompanyDateTypeAD
    Private Const MonthNameType As String = CompanyDateTypeAD
    Private Const SITE_WEB As String = CompanyDateTypeAD
    Private Const strCDT_AD As String = CompanyDateTypeAD
    Private Const SysDate As String = CompanyDateTypeAD
    Private Const system_date As String = CompanyDateTypeAD
    Private Const system_DateType As String = CompanyDateTypeAD
    Private Const TDateTypeBS As String = CompanyDateTypeAD
    Private Const TP_FinDate As String = CompanyDateTypeAD
    Private Const vbCompanyDateTypeBoth As String = CompanyDateTypeAD
    Private Const xbl_english As String = CompanyDateTypeAD
    ' Header and footer labels and the footer totals cleared before a report fills them.
    Private Sub ad(ByVal ParamArray Args() As Object)
        ' Each argument of a call becomes one element of Args, so the footer array arrives as a
        ' single element, not spread out. A call passing only one String array would instead use
        ' that array as Args itself, through array covariance.
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Every Sub from here to ViewData has ad's body; any one of them can replace another with the
    ''' same effect.
    ''' </summary>
    Private Sub AddHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AdjustReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub assignfooter2label(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AssignHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AutoFitCol(ByVal ParamArray Args() As Object)
        ' AutoFitCol sizes no columns here; it only passes its arguments to ClearReportLabels.
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub call_FillLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_Hading_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_Header_And_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_Header_N_Footer_Label(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterAndHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearFormHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearGridHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearHeaderandFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearMasEntries(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearMaster(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearReportHeader_FooterTitle(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearReportHeaderANDFooterCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearReportsSettings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearRptHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearrptlabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub commonFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CreateFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Dim10(ByVal ParamArray Args() As Object)
        ' Dim10 declares nothing; it has ad's body.
        ClearReportLabels(Args)
    End Sub
    Private Sub disappearHFlabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub disply_heading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Erase_Headers_Footers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' FindControl finds and returns nothing; it is a Sub with ad's body.
    ''' </summary>
    Private Sub FindControl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Formate_Bottems(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub formatHeadAndFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub formatLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FrmHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub gridheadstyle(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub gridviewHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Header_Footer_Hide(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HideLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initializecontrols(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LablesVisibleAbled(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub load_FooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub load_MasterPage(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub MonthlyHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub pLabel_Head(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub prn_HeadingFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Re_SetHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHdrResize(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeadFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeadingSelected(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportLED_SetHeadingFont(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Reprint_Headings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reset_hdr_ftr(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetDirectMenu(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetFooterPosition(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub resetLabelCaptions(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetReportFields(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setHeaderFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setHeadFootnew(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeadingFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportForms(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeadingNFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHGColumns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportProperties(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetSearchGridHeadingFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Showrptfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Support_Heading_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub table_view_body_sub_total(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Uncheck_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ViewData(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ' The saved column widths of report ReportName put back on its list.
    Private Sub acname(ByVal ReportName As String, ByVal MastList As ListView)
        ' MastList is passed ByVal, but a ListView is a reference type, so whatever
        ' LoadColumnWidths changes on it is seen on the caller's control.
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Every Sub from here to showVchListInListViewBox has acname's body; Create_Temp_Table creates
    ''' no table and Logtxt writes no log here, each only calls LoadColumnWidths.
    ''' </summary>
    Private Sub AddBlankListColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub addcolintolistviews(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddColWidths(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddMastListEnterprise(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AlterControlView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub applyHeaderStyle(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub applyListViewSettingsOnList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyReportSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplySetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ArrangereportData(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Assign_MasterReport_Header(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ControlMaximize(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CrackListViewFormat(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Create_Heading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Create_Temp_Table(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub create_TmpTblrptbrCList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateColumList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateReportColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub doReportFilters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FieldSetup(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FieldsWidthAdjustment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fillColoumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fillcolumnwidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FIllColWidthServer(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillListViewColumnName(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillStListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub getreportbreadhcrumb(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetReportFilters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub getReportGodownandLocationFields(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub hideSupergridColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ItemListFontSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListView_ItemValues(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadaddcolumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadFirstRowView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadGridLayoutMaster(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadMaster(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadPreferencesMaster(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Logtxt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MakeheadingList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub printcolheader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ProcessExceptionReport(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Range_Selection(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RefreshUserGrid(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportConfiguration(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub reportHD(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ResetListColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setGridColHeight(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setGridColumnWidthAll(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setLastCmdValue(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListHead(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListHeaderHeight(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListLvwColumnOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListViewColumnOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setReportCol(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetReportFormat(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub showVchListInListViewBox(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ' A figure shown with the given count of decimals.
    Private Function _round(ByVal amount As Double, ByVal decimals As Double) As String
        ' Every function from here to ValueWithPrecision returns FormatAmount(amount, decimals) as
        ' is; g, which the report uses with 2 decimals, has the same body.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ADDLED(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function C2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function CalcFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' CheckNumDBVal checks nothing; it only formats.
    ''' </summary>
    Private Function CheckNumDBVal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Common_ProperCheckNo2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConDow(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvDecimalsToString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvRupees(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function CurrDecode(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function DoRoundForOutput(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Fmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatAmtPreDec(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatFixed(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatNo(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FR(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funNumberFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetFormattedNumber_View(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetNumeric(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetRoundNumericString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gprdw(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function mathFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function prtAmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Rounded_Value(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function roundmethod(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function roundval(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function rptA123(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function tmpdecnt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToDisplay2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToNumeric(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Val2String(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ValueWithPrecision(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ' A balance shown with Dr or Cr.
    Private Function ASLLibMoneyFmt(ByVal amount As Double, ByVal Caption As Label) As String
        ' The Label goes along unchanged to FormatBalanceDrCr; each of the five functions in this
        ' group has this body.
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function Curr_2Print(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function Fn_Print_Amt(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function olddrcrtotal(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function ReverseConvert_Currency(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    ' A date as a literal in the SQL of the company database.
    Private Function _sqldate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' The defaults are style 0 and no time part; every function from here to SQL1 passes all
        ' three values on.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateFPS(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateToStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateToStringFor_SQLExpressXXX(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDTS(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Change_Date_To_SQL_FORMAT(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CompanyDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateForDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateWRTCompType(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvertDateForSearch(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvertDateTo_Server_Locale(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function convertDateTypeToDb(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Date_Code(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function dateconvertor(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DBDate1(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FixDate2(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Format2Date(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function formatDateForSqlite(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateSerach(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatSDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FunRchallanDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funSetDateForDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSQLDateStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function gRepDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function gridDateStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function MasterNo_Prefix_Suffix(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function MyDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function RetDateQryFrManat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SQ(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SQL1(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' A date as the company's users read it.
    Private Function _date(ByVal value As Date) As String
        ' Every function from here to xeng, including ADToBS, ConvertDateToBS and FromBStoAD, has
        ' this one body; none changes calendar on its own, so any conversion is whatever
        ' FormatCompanyDate does.
        Return FormatCompanyDate(value)
    End Function
    Private Function ADDateToAC(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ADToBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as2(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as_ENG(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as_g(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ASLLibDateType(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function AsOnDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BetDateToFyYear(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BRLLDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function CDateToStringForDMY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Change_Date_To_Application_FORMAT(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ChangeOrignalDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvSQLDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function dateNormal(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateToMildFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DefaultDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function dsql(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatAltCalendarDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateMDY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatGreggDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatMixDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatSystemDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FromBStoAD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funONLYDateCurrentFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getdates(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetGlobalDateType(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getSystemDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetTranDBDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GSTDateToString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Hijri_DateAsString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Merge_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function RepDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ShDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ShowDateInSelectedSiteFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function showNepaliDates(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ShowYrFrom(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function SystemDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToCompanyDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function xeng(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
#End Region

#Region "The other helpers this class's report files call"
    ' Further names the report files clear their labels, restore their column widths and show
    ' their figures and dates by.
    Private Sub funcsetheaderfooter(ByVal ParamArray Args() As Object)
        ' These three share ad's body.
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayHDR(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' These two share acname's body.
    ''' </summary>
    Private Sub ColWidthRet(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColoumnWidthFromDB(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MakeHeading(ByVal MastList As ListView)
        ' Only the list goes on to ApplyListViewStyle.
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub InsertInList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        ' Cells goes on to FillListValues as one object, whatever its shape.
        FillListValues(MastList, Cells)
    End Sub
    Private Function ShowListTotal_NoDbl(ByVal MastList As ListView, ByVal Totals() As String) As String()
        ' Returns ShowListTotal's result as is.
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function g(ByVal amount As Double, ByVal decimals As Double) As String
        ' The report above formats every cell and footer total through g with 2 decimals.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatN2(ByVal amount As Double, ByVal decimals As Double) As String
        ' FormatN2 and IndianFormat carry g's body; neither sets the decimals or the grouping
        ' style itself.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function IndianFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function getDateUsingSrNoType(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' These four share _sqldate's body and defaults.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateFmtd(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateConvFunc(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Format_SQLDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ChangeRepDateToMonth(ByVal value As Date) As String
        ' ChangeRepDateToMonth returns the whole formatted date, like every function in this
        ' group, not a month.
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDispDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function SysDateConvert(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ENG2BS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function gABL(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function CompanyAsOn(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function asonfun(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function AsOnDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateSqlToDDMMYYYY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function CalendarDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function PV(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ' A date a filter gives in the company's calendar, as the date the queries compare: the
    ' filters hold it as the date itself (as ChangeDateFormatToAD takes it).
    Private Function GSTStringtoDate(ByVal value As Date) As Date
        ' The input is already a Date; a caller passing text has it converted before the call
        ' under Option Strict Off, using the current culture's date rules.
        Return value
    End Function
    Private Function FromLocalDateString(ByVal value As Date) As Date
        Return value
    End Function
    Private Function CompanyBSDate(ByVal value As Date) As Date
        Return value
    End Function
    Private Function GetFilterDate(ByVal value As Date) As Date
        Return value
    End Function
    Private Function ConvertCompanyDate(ByVal value As Date) As Date
        Return value
    End Function
    Private Function GetDateTime(ByVal value As Date) As Date
        Return value
    End Function
    Private Function GetDateTimeTo(ByVal value As Date) As Date
        Return value
    End Function
    Private Function GetEnglishDateTo(ByVal value As Date) As Date
        Return value
    End Function
    ''' <summary>The condition on dated for a date range, both ends included.</summary>
    Private Function BuildItemMiscSearchQuery(ByVal FromDate As Date, ByVal ToDate As Date) As String
        ' The text starts with a space, so it can follow where or and directly. With FromDate and
        ' ToDate on the same day the range is that day, since both bounds are inclusive.
        Return " dated >= " & FormatDateLiteral(FromDate) & " and dated <= " & FormatDateLiteral(ToDate)
    End Function
    ''' <summary>The last day of the calendar quarter Dated falls in.</summary>
    Private Function GetQuarterEndDate(ByVal Dated As Date) As Date
        ' Day 0 of a month is the last day of the month before. For August: (8-1)\3 = 2, 2*3+4 =
        ' 10, so DateSerial gives the last day of September; for November the month becomes 13,
        ' which DateSerial rolls into January of the next year, giving the last day of December.
        Return DateSerial(Year(Dated), ((Month(Dated) - 1) \ 3) * 3 + 4, 0)
    End Function
    ' The first day of the financial year the company is open in (as AccRepModule's
    ' ReportFromDateText), and the day its books start.
    Private Function GetCurrentDate() As String
        ' Two-digit day, two-digit month and four-digit year, joined by hyphens in that order.
        Return Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy")
    End Function
    Private Function FinancialYearStart(ByVal Value As String) As Date
        Return AppGlobals.Comp_FYBegin
    End Function
    Private Function OpeningDate(ByVal Value As String) As Date
        ' OpeningDate returns Comp_BooksFrom, the same start the quarterly report uses for its
        ' window and quarters.
        Return AppGlobals.Comp_BooksFrom
    End Function
    ' A row tag's text field, and a figure read from a field, Null as 0 (StockValuationReport).
    Private Function PrepareTag(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Private Function getUserProperty(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Private Function GetTagPrefix(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Private Function ValOrZero(ByVal Value As Object) As Double
        Return getBundleCommaValueDoubleNew(Value)
    End Function
    Private ReadOnly Property Acc_Name As String
        Get
            ' Read from DatabaseHandles.ActiveModel on every Get, so the report's Acc_Model test
            ' follows the model active when its query is built.
            Return DatabaseHandles.ActiveModel
        End Get
    End Property
    Private Function LoadItemGrpMaster(ByVal Master_Code As Long) As MasterConfig.udtMasterItemGrp
        ' Both functions forward to the shared settings objects in AppGlobals.
        Return AppGlobals.MasterSettings.LoadItemGrpMaster(Master_Code)
    End Function
    Private Function LoadConfigParameter(ByVal ItemGrpCode As Long) As ConfigurationInfo.udtInvParameterSetting
        Return AppGlobals.Configuration.LoadConfigParameter(ItemGrpCode)
    End Function

    ' Group code lists, each code followed by a comma, for an IN list the caller closes with -1:
    ' an item, material centre or account group named GroupNames and the groups under it; an
    ' account group by name; the voucher series of a branch; an account group by code.
    Private Function WOIRSPG(ByVal GroupNames As String) As String
        ' Every function from here to GroupCodeList passes the names straight to
        ' GroupCodeWithUnderGroup.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MastGrpStr(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function funcMasterGroupSet(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGrpCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function mg(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCCollection(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function pGroupWithSub(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllChrGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMaster_GroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMastItemString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getGroupsMaster(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSqlValue(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MasterGroupGetAllChildCSV(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function CreateString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCGrpCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMachineGroupList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemGroupList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Fetch_MasterGRPCodeFromMaster(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodeCollection(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ItemGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetPRMID(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMcID(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Convert2Ledger_Code(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function q(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function stritemgroupcodestring(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function cmd1(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function TagGroupName(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function AcGroup_StringForInNotInCriteria(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindAllUnderThisUnderlyingItemGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Getgroupunder(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        ' From here to Change_MultipleString_IntoSeries each function calls the two-argument
        ' GetSubGroupCodes, taking a name and a group flag.
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function MastercodeString(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetMasterGrpString(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function MultiParent2Ledger_Code(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function AccountGroupGetAllChildCSV(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function getstringautofill(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetGroupMaterCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function BracketList(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function TagGrpName(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function AcGroup_String1ForInNotInCriteria(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetAccountGroupCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function FindAllUnderThisUnderlyingGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GroupNameToCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function AddMasterCodeOfSubGrouped(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function Change_MultipleString_IntoSeries(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GroupToCode(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        ' GroupToCode and the three after it return GetBranchSeriesCodes for a branch name,
        ' whatever their names say.
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function _getstringvalform(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function GenerateString(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function MakeRepString(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function SubGroupLevelCode(ByVal GroupCode As Long) As String
        ' These two call the overload of GetSubGroupCodes that takes a code.
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function getvariable(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function

    ''' <summary>
    ''' The codes of the masters under the groups GroupCodes (a code list ending in a comma), each
    ''' followed by a comma, for an IN list the caller closes with -1.
    ''' </summary>
    Private Function MemberCodes(ByVal GroupCodes As String) As String
        Dim Codes As String = ""
        ' The caller's list is closed here with -1, so it must end in a comma. ParentGrp matches
        ' only direct children of the listed groups, so deeper levels are included only when
        ' GroupCodes already lists those subgroups.
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE ParentGrp IN (" & GroupCodes & "-1)", New Object() {})
        Do Until rs.EOF
            ' Each code is followed by a comma, so codes 5 and 9 give "5,9," and the result can
            ' feed another IN list closed with -1, as GroupOpeningText does; no matching rows give
            ' an empty result.
            Codes = Codes & rs.Fields("Code").Value & ","
            rs.MoveNext()
        Loop
        Return Codes
    End Function
    ' The items of an item group (by code, or by name) and of the groups under it; the accounts of
    ' an account group by code; the material centres of a centre group by name.
    Private Function GetGroupItemCodes(ByVal GroupCode As Long) As String
        ' NewMasterService.getItemGrpCode supplies the group list that MemberCodes expands into
        ' item codes; cnt and cq share this.
        Return MemberCodes(NewMasterService.getItemGrpCode(GroupCode))
    End Function
    Private Function cnt(ByVal GroupCode As Long) As String
        Return GetGroupItemCodes(GroupCode)
    End Function
    Private Function cq(ByVal GroupCode As Long) As String
        Return GetGroupItemCodes(GroupCode)
    End Function
    Private Function GroupTree(ByVal GroupNames As String) As String
        ' Two steps: first the groups named and those under them, then their members.
        Return MemberCodes(GroupCodeWithUnderGroup(GroupNames))
    End Function
    Private Function SubItemCategory(ByVal GroupNames As String) As String
        Return MemberCodes(GroupCodeWithUnderGroup(GroupNames))
    End Function
    Private Function GroupAccountCodes(ByVal GroupCode As Long) As String
        ' The same expansion, starting from an account group code.
        Return MemberCodes(GetSubGroupCodes(GroupCode))
    End Function

    ' Month filters as the GST summaries take them: a month by name (or a date in it) as its
    ' number, a quarter by its months' names ("Apr-Jun") as its month numbers, and a month
    ' number as the name of its quarter.
    Private Function getMonth(ByVal Month As Object) As Integer
        ' A month name is looked up first; if that gives 0 the value is read as a date and its
        ' month taken, and text that is neither makes CDate throw.
        Dim MonthNo As Integer = GetMonthNo(Trim(CStr(Month)))
        ' Qualified because the parameter named Month hides the Month function inside this
        ' function.
        If MonthNo = 0 Then MonthNo = Microsoft.VisualBasic.Month(CDate(Month))
        Return MonthNo
    End Function
    Private Function Get_MonthNo(ByVal Month As Object) As Integer
        Return getMonth(Month)
    End Function
    Private Function prtMonthNameReturnMonNo(ByVal Month As Object) As Integer
        Return getMonth(Month)
    End Function
    Private Function GetQuarterMonths(ByVal Quarter As Object) As String
        ' Only the first three characters count, so "Apr-Jun" and "April" both start at month 4;
        ' Strings.Left is qualified so it cannot resolve to another member named Left.
        Dim FirstMonth As Integer = getMonth(Strings.Left(Trim(CStr(Quarter)), 3))
        ' The Mod steps wrap past December: a first month of 11 gives "11,12,1", and 4 gives
        ' "4,5,6".
        Return FirstMonth & "," & ((FirstMonth Mod 12) + 1) & "," & (((FirstMonth + 1) Mod 12) + 1)
    End Function
    Private Function Get_MonthNumbers(ByVal Quarter As Object) As String
        Return GetQuarterMonths(Quarter)
    End Function
    Private Function jobno(ByVal Quarter As Object) As String
        Return GetQuarterMonths(Quarter)
    End Function
    Private Function Qutrmonths(ByVal Quarter As Object) As String
        Return GetQuarterMonths(Quarter)
    End Function
    Private Function cityname(ByVal MonthNo As Integer) As String
        ' Quarters here are calendar quarters: month 8 gives (7\3)*3+1 = 7, so the text is the
        ' short names of months 7 and 9 joined by a hyphen.
        Dim FirstMonth As Integer = ((MonthNo - 1) \ 3) * 3 + 1
        Return GetMonthName(FirstMonth, True) & "-" & GetMonthName(FirstMonth + 2, True)
    End Function
    Private Function prtMonth(ByVal MonthNo As Integer) As String
        Return cityname(MonthNo)
    End Function
    Private Function prtMonthNo(ByVal MonthNo As Integer, ByVal Abbreviate As Boolean) As String
        Return GetMonthName(MonthNo, Abbreviate)
    End Function

    ''' <summary>
    ''' An item group's stock as "quantity,rate,value": the items of GroupCode and of the groups
    ''' under it, as on AsOn, in the material centres MCMode ("ALL", "ONE" with MCName) picks
    ''' (StockValuationReport.StockGroupSelect).
    ''' </summary>
    Private Function GroupStockText(ByVal GroupCode As Long, ByVal AsOn As Date, ByVal MCMode As String, ByVal MCName As String) As String
        ' StockGroupSelect's result is split on semicolons; the first part is read as quantity and
        ' the second as value.
        Dim Figures() As String = Split(StockGroupSelect(GroupCode, AsOn, MCMode, "", MCName, AppGlobals.TempSelectedMC, "Y", False, Nothing), ";")
        Dim Rate As Double = 0
        ' A zero quantity leaves the rate at 0 instead of dividing by zero.
        If CDbl(Figures(0)) <> 0 Then Rate = CDbl(Figures(1)) / CDbl(Figures(0))
        ' With quantity 10 and value 250 the result is "10,25,250".
        Return Figures(0) & "," & Rate & "," & Figures(1)
    End Function
    ''' <summary>
    ''' The opening stock entered in the item masters (MasterOpnItem) of an item group's items and
    ''' of the groups under it, as "quantity,rate,value".
    ''' </summary>
    Private Function GroupOpeningText(ByVal GroupCode As Long) As String
        ' GetGroupItemCodes ends in a comma, so -1 closes the IN list.
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT SUM(v1) AS Qty, SUM(v4) AS Amt FROM MasterOpnItem WHERE MasterCode1 IN (" & GetGroupItemCodes(GroupCode) & "-1)", New Object() {})
        ' Concatenating with "" turns a Null sum into an empty string, and Val of that is 0, so a
        ' group with no opening rows yields "0,0,0".
        Dim Qty As Double = Val("" & rs.Fields("Qty").Value)
        Dim Amt As Double = Val("" & rs.Fields("Amt").Value)
        ' With quantity 4 and amount 100 the text is "4,25,100".
        Return Qty & "," & If(Qty = 0, 0, Amt / Qty) & "," & Amt
    End Function
    Private Function GroupStockSummary(ByVal GroupCode As Long, ByVal ValuationMethod As Integer, ByVal Level As Integer, ByVal ReportFilters As ArrayList) As String
        ' Reads the date from ReportFilters(0), the MC mode from (3) and the MC name from (4).
        Return GroupStockText(GroupCode, CDate(ReportFilters(0)), ReportFilters(3), ReportFilters(4))
    End Function
    Private Function GetOpeningstockvalue(ByVal GroupCode As Long, ByVal ValuationMethod As Integer, ByVal Level As Integer, ByVal ReportFilters As ArrayList) As String
        ' Uses a different filter layout: the date from (4), the MC mode from (2) and the MC name
        ' from (3).
        Return GroupStockText(GroupCode, CDate(ReportFilters(4)), ReportFilters(2), ReportFilters(3))
    End Function
    Private Function GetItemOpnQty(ByVal GroupCode As Long, ByVal ValuationMethod As Integer, ByVal Level As Integer, ByVal GroupName As String) As String
        Return GroupOpeningText(GroupCode)
    End Function
    Private Function StkValuationMethod_Costing(ByVal GroupCode As Long, ByVal ValuationMethod As Integer, ByVal Level As Integer, ByVal GroupName As String) As String
        Return GroupOpeningText(GroupCode)
    End Function

    ' The container names some files reach this class's helpers and the report flags through.
    Private ReadOnly Property MDIMain As StockValuationReport.ReportOptions
        Get
            ' Returns AppGlobals.Session, typed as StockValuationReport.ReportOptions.
            Return AppGlobals.Session
        End Get
    End Property
    Private tmprsrecordcount1 As Long
    Private ReportRowNo As Long
    ''' <summary>
    ''' Same value as every date-type constant above.
    ''' </summary>
    Private Const CalendarDateType As String = CompanyDateTypeAD
    Private NotInheritable Class GF
        Public Shared Function Format(ByVal amount As Double, ByVal decimals As Double) As String
            ' Shared, so calls written as GF.Format need no instance.
            Return FormatAmount(amount, decimals)
        End Function
    End Class
    Private NotInheritable Class Save
        Public Shared Function DateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
            ' Shared form of _sqldate with the same defaults.
            Return FormatDateLiteral(value, style, includeTime)
        End Function
    End Class
    Private NotInheritable Class DateType
        ''' <summary>
        ''' DateType.BS and eCompanyDateType.ENGLISH both hold CompanyDateTypeAD, like the constants
        ''' above.
        ''' </summary>
        Public Const BS As String = CompanyDateTypeAD
    End Class
    Private NotInheritable Class eCompanyDateType
        Public Const ENGLISH As String = CompanyDateTypeAD
    End Class
    ''' <summary>
    ''' The voucher types the reconciliation ledger names: the three a ledger leaves out (as
    ''' VchType.J, GST_TDS and Material_Receipts_Note) and the stock vouchers.
    ''' </summary>
    Private Enum enVchType
        ''' <summary>
        ''' Each member takes its VchType value, so converting between enVchType and VchType keeps
        ''' the number; ApprovalReceipt equals VchType.J.
        ''' </summary>
        ApprovalReceipt = VchType.J
        DelChalan = VchType.GST_TDS
        ManufacDocNo = VchType.Material_Receipts_Note
        Sales = VchType.Sales
        SalesReturn = VchType.SalesReturn
        Purchase = VchType.Purchase
        PurcReturn = VchType.PurchaseReturn
        MaterialIssue = VchType.MaterialIssue
        MaterialReceipt = VchType.MaterialReceipt
        StockTransfer = VchType.StockTransfer
    End Enum
    ''' <summary>The TranType of a tran2 line: 1 an item line, 2 a bill sundry (InventryVoucherUDT).</summary>
    Private Enum enDetailSrNoType
        ''' <summary>
        ''' 1 is the value the report's queries filter on with trantype=1.
        ''' </summary>
        ItemOrRateDetail = 1
        AddLessAmt = 2
    End Enum
    ''' <summary>The DC of a bill reference: 1 debit, 2 credit (InventryVoucherUDT).</summary>
    Private Enum enDrCr
        Dr = 1
        Cr = 2
    End Enum
    Private Enum GroupType
        ''' <summary>
        ''' Values come from MasterConfig.eMasterType: ParameterGroup equals ItemGroup and
        ''' MachineGroup equals Material_Center.
        ''' </summary>
        ParameterGroup = MasterConfig.eMasterType.ItemGroup
        MachineGroup = MasterConfig.eMasterType.Material_Center
        Item = MasterConfig.eMasterType.Item
        Category = MasterConfig.eMasterType.Category
    End Enum
    ''' <summary>An item group that keeps the common parameter configuration (group -1).</summary>
    Private Enum ParameterConfigurationType
        ''' <summary>
        ''' Itemwise equals MasterConfig.EnumGrpCategory.DefaultConfig.
        ''' </summary>
        Itemwise = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
#End Region

#Region "The one-letter names MixReport.LoadLedgerAccWiseOneParty and MixReport.GDeliverynote_Pending reach their helpers by"
    ' Each of those reports declares g, h, i and f as one of these: g (and e) the services,
    ' settings and database model, h the figure format, f the SQL date, i the report steps and
    ' the report's own state.
    Private NotInheritable Class ReportServices
        ''' <summary>
        ''' Each field is assigned once, when an instance is created; a later reassignment of the
        ''' AppGlobals member is not seen through an existing instance.
        ''' </summary>
        Public ReadOnly ar As ConfigurationInfo = AppGlobals.Configuration
        Public ReadOnly [as] As MasterService = AppGlobals.MasterData
        Public ReadOnly av As MasterConfig = AppGlobals.MasterSettings
        Public ReadOnly ax As ConfigurationInfo.udtAccountConfiguration = AppGlobals.AccountSettings
        Public ReadOnly ay As ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        Public ReadOnly bc As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Public ReadOnly bq As ExecuteQuery = AppGlobals.QueryExecutor
        ''' <summary>
        ''' bq and br hold the same executor.
        ''' </summary>
        Public ReadOnly br As ExecuteQuery = AppGlobals.QueryExecutor
        ''' <summary>
        ''' The model name is set at construction, unlike Acc_Name, which reads it on every Get.
        ''' </summary>
        Public ReadOnly ag As String = DatabaseHandles.ActiveModel
    End Class
    Private NotInheritable Class FigureFormat
        ''' <summary>
        ''' An instance method, so callers need a FigureFormat object; the body is g's.
        ''' </summary>
        Public Function g(ByVal amount As Double, ByVal decimals As Double) As String
            Return FormatAmount(amount, decimals)
        End Function
    End Class
    Private NotInheritable Class SqlDates
        ''' <summary>
        ''' Instance form of _sqldate with the same defaults.
        ''' </summary>
        Public Function b(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
            Return FormatDateLiteral(value, style, includeTime)
        End Function
    End Class
    Private NotInheritable Class ReportSteps
        ''' <summary>
        ''' Session is read once, when the instance is created.
        ''' </summary>
        Public ReadOnly bkj As StockValuationReport.ReportOptions = AppGlobals.Session
        Public Const bkx As String = CompanyDateTypeAD
        ''' <summary>The row counter the progress bar is stepped by.</summary>
        Public bki As Long
        ''' <summary>The parameter configuration of the report's item group.</summary>
        Public bkl As ConfigurationInfo.udtInvParameterSetting
        ''' <summary>
        ''' ad, ai, d, av and ax here have the bodies of MixReport's ad, acname, MakeHeading,
        ''' InsertInList and ShowListTotal_NoDbl.
        ''' </summary>
        Public Sub ad(ByVal ParamArray Args() As Object)
            ClearReportLabels(Args)
        End Sub
        Public Sub ai(ByVal ReportName As String, ByVal MastList As ListView)
            LoadColumnWidths(ReportName, MastList)
        End Sub
        Public Sub d(ByVal MastList As ListView)
            ApplyListViewStyle(MastList)
        End Sub
        Public Sub av(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
            FillListValues(MastList, Cells)
        End Sub
        Public Function ax(ByVal MastList As ListView, ByVal Totals() As String) As String()
            Return ShowListTotal(MastList, Totals)
        End Function
        ''' <summary>
        ''' Bracketed because As is a keyword; it formats like _date.
        ''' </summary>
        Public Function [as](ByVal value As Date) As String
            Return FormatCompanyDate(value)
        End Function
        Public Function aj(ByVal GroupCode As Long) As String
            Return GetSubGroupCodes(GroupCode)
        End Function
        Public Function bc(ByVal GroupNames As String) As String
            ' bc and bk have the same body.
            Return GroupCodeWithUnderGroup(GroupNames)
        End Function
        Public Function bk(ByVal GroupNames As String) As String
            Return GroupCodeWithUnderGroup(GroupNames)
        End Function
        Public Function e(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
            Return GetBranchSeriesCodes(BranchName, IsGroup)
        End Function
        ''' <summary>The first day of the financial year the company is open in, as dd-MM-yyyy.</summary>
        Public Function j() As String
            ' Same text as GetCurrentDate.
            Return Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy")
        End Function
    End Class
    ''' <summary>
    ''' The account groups of the balance sheet the ledger counts opening balances for, by their
    ''' fixed codes (the codes MixReport.LoadReconcilationLedger lists in the same order).
    ''' </summary>
    Private NotInheritable Class TB_Enum
        Public Enum BS
            ''' <summary>
            ''' [Enum].GetValues lists members in value order, not declaration order, so there
            ''' Long_Term_Loans_And_Advances (125) comes before Long_Term_Investment (126).
            ''' </summary>
            Fixet_Assets = 122
            Intangible_Assets = 123
            LivestockExcludedFromCurAsset = 124
            Long_Term_Investment = 126
            Long_Term_Loans_And_Advances = 125
            Non_Current_Assets_EX_Items = 127
            Share_Capital = 115
            BalanceOfProfit = 108
        End Enum
    End Class
#End Region

End Class
