' Fills a ListView with a purchase report that has one row per party and one column, or one
' quantity and amount pair, for each of the twelve months from the company's books start. The
' method reads its choices by position from ReportFilters, then builds the column headers and
' header labels. It assembles a grouped SQL query over tran1 and tran2 with a month window and the
' account, item and MC filters. It walks the party-sorted recordset, accumulating each party's
' month cells in one shared string array and adding the finished row when the party code changes,
' while column totals build up in Throw_Total_Footer. The ReportReload argument and
' AppGlobals.reportAbort decide whether a load runs at all and whether it stops part way.
Partial Public Class PurAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 to 2 give the account mode, group and name; 3 to 5 the
    ''' item mode, group and name or category; 6 to 8 the MC mode, group and name; 9 and 10 the from
    ''' and to month labels; 11 the master1 column shown as the party name; 12 the quantity kind
    ''' (Main, Alternate or Sub); 13 and 14 the "Y"/"N" flags for a PAN/GST column and for quantity
    ''' columns. Throw_Total_Footer receives one running total per list column, and ReportReload is
    ''' written back to the caller.
    ''' </summary>
    Public Sub loadPurchasePartyWiseStandardMonthly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                                              ByRef Lbl_Header5 As Label, _
                                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                                              ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts processed records, starting at 1; it feeds only the progress bar percentage.
        Dim ReportSrNo As Long

        ' When the refresh box is checked and ReportReload is already True, the method only sets
        ' tmpentercnt and reportAbort, hides the progress bar and returns, leaving the list
        ' untouched. Any other call sets ReportReload True, so the next call made with the box
        ' checked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Standard - Monthly"

        Dim GroupName As String = ""

        ' GroupName is needed only by the GROUP account filter in the query, where
        ' AccountGroupCodes supplies the text placed inside an IN list.
        If ReportFilters(0) = "GROUP" Then GroupName = AccountGroupCodes(ReportFilters(1), False)

        ' Both items and columns are cleared because the column layout depends on filters 13 and
        ' 14 and can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' MthName and MthNumber are parallel: index i holds the short name and the calendar month
        ' number of the month i months after the books start. MthName labels the columns, and
        ' MthNumber maps each query row's month number back to a column position. With books
        ' starting in April, index 0 is "Apr"/4 and index 9 is "Jan"/1.
        Dim MthName(12) As Object
        Dim MthNumber(12) As Object
        ' The books start date anchors both the month headers and, outside CompDateType, the date
        ' bounds of the query.
        Dim vardt As DateTime = AppGlobals.Comp_BooksFrom_Roman
        For i = 0 To 11
            ' Mid(...,1,3) keeps the first three letters of the month name, so headers read like
            ' "Apr Qty.".
            MthName(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, vardt))), 1, 3)
            MthNumber(i) = Month(DateAdd(DateInterval.Month, i, vardt))
        Next

        ' The from and to labels are matched against the twelve months from the books start. The
        ' first loop writes the lower bound and opens a parenthesis, and the second appends the
        ' upper bound and closes it, so the loops must run in this order. A side gets text only
        ' when its label matches one of the twelve months.
        Dim FromMonthStartDate As String = ReportFilters(9)
        Dim ToMonthEndDate As String = ReportFilters(10)
        Dim MonthWiseDateCriteria As String = ""
        For mh1 As Integer = 0 To 11
            ' For CompDateType companies the label is compared with each month's MonStartEndDate
            ' text, and the bound date comes from MonthNameToDate on the filter text itself.
            ' Otherwise the label must equal the full month name, and the bound is the books start
            ' shifted by mh1 months.
            If AppGlobals.Comp_CompanyDateType = CompDateType Then
                If FromMonthStartDate = MonStartEndDate(Month(DateAdd(DateInterval.Month, mh1, vardt))) Then
                    If LicenseType = "Acc_Model" Then
                        ' Acc_Model wraps date literals in # as Access SQL expects, while other
                        ' license types use quoted strings. Both are formatted dd-MMM-yyyy.
                        MonthWiseDateCriteria = "(tran2.dated >= #" & Format(CDate(MonthNameToDate(ReportFilters(9))), "dd-MMM-yyyy") & "# "
                    Else
                        MonthWiseDateCriteria = "(tran2.dated >= '" & Format(CDate(MonthNameToDate(ReportFilters(9))), "dd-MMM-yyyy") & "' "
                    End If
                    Exit For
                End If
            Else
                ' Here filter 9 must equal the full name returned by MonthName, such as "June",
                ' not the three-letter header text.
                If FromMonthStartDate = MonthName(Month(DateAdd(DateInterval.Month, mh1, vardt))) Then
                    If LicenseType = "Acc_Model" Then
                        ' The lower bound is inclusive (>=). With April books and a from label of
                        ' "June", mh1 is 2, so the bound is the books start plus two months.
                        MonthWiseDateCriteria = "(tran2.dated >= #" & Format(DateAdd(DateInterval.Month, mh1, vardt), "dd-MMM-yyyy") & "# "
                    Else
                        MonthWiseDateCriteria = "(tran2.dated >= '" & Format(DateAdd(DateInterval.Month, mh1, vardt), "dd-MMM-yyyy") & "' "
                    End If
                    Exit For
                End If
            End If
        Next
        ' Runs after the lower bound exists; it appends to MonthWiseDateCriteria and closes the
        ' parenthesis opened there.
        For mh1 As Integer = 0 To 11
            If AppGlobals.Comp_CompanyDateType = CompDateType Then
                ' Only the fact of a match matters in this branch, because the bound is derived
                ' from filter 10 rather than from mh1.
                If ToMonthEndDate = MonStartEndDate(Month(DateAdd(DateInterval.Month, mh1, vardt))) Then
                    If LicenseType = "Acc_Model" Then
                        ' Here the end date comes from MonthNameToDate on ReportFilters(10), not
                        ' from the books start. The bound is one month after it, used with a strict <.
                        MonthWiseDateCriteria = MonthWiseDateCriteria & " and tran2.dated < #" & Format(DateAdd(DateInterval.Month, 1, CDate(MonthNameToDate(ReportFilters(10)))), "dd-MMM-yyyy") & "# )"
                    Else
                        MonthWiseDateCriteria = MonthWiseDateCriteria & " and tran2.dated < '" & Format(DateAdd(DateInterval.Month, 1, CDate(MonthNameToDate(ReportFilters(10)))), "dd-MMM-yyyy") & "' )"
                    End If
                    Exit For
                End If
            Else
                ' The to label is compared with full month names, just as the from label was.
                If ToMonthEndDate = MonthName(Month(DateAdd(DateInterval.Month, mh1, vardt))) Then
                    If LicenseType = "Acc_Model" Then
                        ' The upper bound is the books start plus mh1 + 1 months, used with a
                        ' strict <, so every day of the chosen month is included. With April books
                        ' and a to label of "August", mh1 is 4 and the bound falls five months
                        ' after the start.
                        MonthWiseDateCriteria = MonthWiseDateCriteria & " and tran2.dated < #" & Format(DateAdd(DateInterval.Month, mh1 + 1, vardt), "dd-MMM-yyyy") & "# )"
                    Else
                        MonthWiseDateCriteria = MonthWiseDateCriteria & " and tran2.dated < '" & Format(DateAdd(DateInterval.Month, mh1 + 1, vardt), "dd-MMM-yyyy") & "' )"
                    End If
                    Exit For
                End If
            End If
        Next


        Dim mrsReport As ADODB.Recordset = New ADODB.Recordset

        ' The column order set here must match the lvitms slots filled later: the name at 0, the
        ' optional PAN/GST at 1, then the month cells, then the totals.
        MastList.Columns.Add("Account Name", 180, HorizontalAlignment.Left)
        Dim PanGstSql As String = ""
        ' PanGstSql names the master1 column that the query returns as Gstin. It stays empty
        ' unless filter 13 is "Y", and the query refers to it only under that same condition.
        If ReportFilters(13) = "Y" Then
            If AppGlobals.Comp_CompanyDateType = CompDateType Then
                MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Left)
                ' The header is "PAN No." for CompDateType companies, and otherwise "GST No." or
                ' "GSTIN" depending on whether Comp_GSTType is "VAT".
                PanGstSql = " T12 "
            Else
                If AppGlobals.Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    PanGstSql = " T10 "
                Else
                    MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
                    PanGstSql = " T15 "
                End If
            End If
        End If



        ' With quantities, each month gets a Qty and an Amt column, 24 in all plus two totals.
        ' Without them there is one amount column per month plus one total.
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add(MthName(0) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(1) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(2) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(3) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(4) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(5) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(6) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(7) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(8) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(9) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(10) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(11) & " Qty.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        ElseIf ReportFilters(14) = "N" Then
            MastList.Columns.Add(MthName(0), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(1), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(2), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(3), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(4), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(5), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(6), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(7), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(8), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(9), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(10), 70, HorizontalAlignment.Right)
            MastList.Columns.Add(MthName(11), 70, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
        End If


        FillListViewHead(MastList)
        ' Details view is needed for the columns and subitems to be shown at all.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        selectcolumnwidth("PurchasePartyWiseStandardMonthly", MastList)

        ' lvitms is the working row. It is reused across records and blanked only when a new party
        ' starts, so one party's month cells build up over several recordset rows.
        Dim lvitms(100) As String
        ' Repainting stays suspended while rows are added; both later exits, the abort and the
        ' normal end, call EndUpdate.
        MastList.BeginUpdate()

        ' lvitm holds the row last built from lvitms. It is replaced on every record, added to the
        ' list when the party changes, and added once more after the loop.
        Dim lvitm As New ListViewItem


        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header labels echo the item, account and MC modes. A mode value other than those
        ' listed leaves its label as ClearReportLabels set it.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(5)
        End If

        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account : Selected "
        End If

        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If

        ' The from and to labels are shown exactly as the user chose them, not as the computed
        ' bound dates.
        Lbl_Header5.Text = "From : " & ReportFilters(9) & " To : " & ReportFilters(10)

        ' The grouped query is wrapped in an outer select so that the computed qty and party
        ' columns can be used in the outer WHERE and ORDER BY.
        Dim SqlStr As String = " select * from ( SELECT "
        ' Under Acc_Model the month column has no alias. The loop reads it by position as
        ' Fields(0), so it must stay the first column of the select.
        If LicenseType = "Acc_Model" Then
            SqlStr = SqlStr & " month(tran2.dated)"
        Else
            SqlStr = SqlStr & " month(tran2.dated) as m"
        End If

        ' amt is the sum of tran2.v151 for each party and month.
        SqlStr = SqlStr & ", sum(tran2.v151) AS amt,  tran1.v1 as partycode , "

        ' Filter 12 picks which tran2 column is summed as qty; the outer WHERE qty<>0 refers to
        ' this alias.
        If ReportFilters(12) = "Main" Then
            SqlStr = SqlStr & " sum(tran2.v145) AS qty, "
        ElseIf ReportFilters(12) = "Alternate" Then
            SqlStr = SqlStr & " sum(tran2.v146) AS qty, "
        ElseIf ReportFilters(12) = "Sub" Then
            SqlStr = SqlStr & " sum(tran2.v147) AS qty , "
        End If
        ' The party name comes from the master1 column named by filter 11, through a correlated
        ' subquery on tran1.v1. That column name is put into the SQL as it stands.
        SqlStr = SqlStr & " (select " & ReportFilters(11) & "  from master1 where code = tran1.v1) AS party "

        If ReportFilters(13) = "Y" Then
            SqlStr = SqlStr & " ,(select " & PanGstSql & " from master1 where code=tran1.v1) AS Gstin "
        End If

        SqlStr = SqlStr & " FROM tran2, tran1 "
        ' Rows are limited to vchtype 2 and trantype 1 and to the month window.
        ' MonthWiseDateCriteria carries its own parentheses, so the filters appended below join
        ' with AND.
        SqlStr = SqlStr & " WHERE tran2.vchcode=tran1.vchcode And tran2.vchtype=2 And tran2.trantype=1 and " & MonthWiseDateCriteria & " "

        If ReportFilters(0) = "ONE" Then
            ' The account is matched by name or alias. Single quotes are doubled so a name
            ' containing an apostrophe stays inside the string literal.
            SqlStr = SqlStr & " and tran1.v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The trailing -1 keeps the IN list non-empty when GroupName is empty.
            SqlStr = SqlStr & " and tran1.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & GroupName & " -1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
            SqlStr = SqlStr & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is placed directly in the IN list, so it must already be a
            ' comma-separated list of codes.
            SqlStr = SqlStr & " and tran1.v1 in (" & AppGlobals.TempSelectedAccount & ") "
        End If

        ' The item filter applies to tran2.mastercode1; the ALL mode adds no condition.
        If ReportFilters(3) = "ONE" Then
            SqlStr = SqlStr & "  and tran2.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
        ElseIf ReportFilters(3) = "GROUP" Then
            ' As with accounts, ItemGroupCodes supplies the list text and -1 closes it.
            SqlStr = SqlStr & " and tran2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & ItemGroupCodes(ReportFilters(4)) & "-1))  "
        ElseIf ReportFilters(3) = "SELECTED" Then
            SqlStr = SqlStr & " and tran2.mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            ' The CATEGORY mode turns the name in filter 5 into a code through MasterName2Code
            ' with type 121, and keeps items linked to that code in mastercategory.
            SqlStr = SqlStr & " and tran2.mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ")"
        End If

        ' The MC filter applies to tran2.mastercode2, with the same ONE, GROUP, ALL and SELECTED
        ' modes as the account filter.
        If ReportFilters(6) = "ONE" Then
            SqlStr = SqlStr & " and  tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            SqlStr = SqlStr & " and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            SqlStr = SqlStr & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            ' TempSelectedMC is inserted unchanged, like the selected accounts and items.
            SqlStr = SqlStr & " and tran2.mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If


        ' Grouping by party and month number gives at most one row per party per calendar month;
        ' the year is not part of the key.
        SqlStr = SqlStr & " GROUP BY tran1.v1, month(tran2.dated) "
        ' Sorting by party and then partycode keeps each party's rows together, which the
        ' row-building loop relies on. Rows whose quantity sums to zero are dropped even when
        ' their amount is not zero.
        SqlStr = SqlStr & "   ) as v where qty<>0 ORDER BY party, partycode "
        ' The recordset is read forward with MoveNext, and its RecordCount drives the progress
        ' bar.
        mrsReport = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

        Dim oldcode As String = ""
        ' oldcode1 holds the previous record's party code. The value 999999999999999999 means no
        ' party has been read yet; it fits in a Long.
        Dim oldcode1 As Long = 999999999999999999
        Dim oldcode2 As Object = ""

        ' PartyQty and PartyAmt are the current party's running sums, shown in the total columns
        ' and reset when the party changes.
        Dim PartyQty As Double
        Dim PartyAmt As Double

        ReportSrNo = 1
        ' An empty result adds no row, leaving the columns and header labels only.
        If mrsReport.RecordCount <> 0 Then
            While Not mrsReport.EOF

                ' When reportAbort is True the load stops before this record. Rows already added
                ' stay in the list, the list is unfrozen and the recordset is closed.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    mrsReport.Close()
                    Exit Sub
                End If
                ' ReportSrNo is read before it is incremented. With 50 records the bar shows 2 on
                ' the first record and 100 on the last, and CInt rounds the fractional percentages
                ' in between.
                PrgressBar.Value = CInt((ReportSrNo / mrsReport.RecordCount) * 100)
                ReportSrNo = ReportSrNo + 1

                ' Start of a new party. The row built for the previous party is only complete once
                ' the party code changes, so it is added to the list here. The sentinel check
                ' skips that add on the very first record. This depends on all rows of one party
                ' arriving one after another, which ORDER BY party, partycode in the query gives.
                If oldcode1 = 999999999999999999 Or oldcode1 <> mrsReport.Fields("partycode").Value Then
                    ' lvitm at this point is the row built from the previous record, which by then
                    ' holds all of that party's months.
                    If oldcode1 <> 999999999999999999 Then MastList.Items.Add(lvitm)
                    ' Slots 0 to 30 are blanked, which covers every slot used (up to 27 in the
                    ' widest layout), so no month value carries over from the previous party.
                    lvitms(0) = ""
                    lvitms(1) = ""
                    lvitms(2) = ""
                    lvitms(3) = ""
                    lvitms(4) = ""
                    lvitms(5) = ""
                    lvitms(6) = ""
                    lvitms(7) = ""
                    lvitms(8) = ""
                    lvitms(9) = ""
                    lvitms(10) = ""
                    lvitms(11) = ""
                    lvitms(12) = ""
                    lvitms(13) = ""
                    lvitms(14) = ""
                    lvitms(15) = ""
                    lvitms(16) = ""
                    lvitms(17) = ""
                    lvitms(18) = ""
                    lvitms(19) = ""
                    lvitms(20) = ""
                    lvitms(21) = ""
                    lvitms(22) = ""
                    lvitms(23) = ""
                    lvitms(24) = ""
                    lvitms(25) = ""
                    lvitms(26) = ""
                    lvitms(27) = ""
                    lvitms(28) = ""
                    lvitms(29) = ""
                    lvitms(30) = ""
                    PartyQty = 0
                    PartyAmt = 0
                End If

                ' The name and PAN/GST are written only on a party's first record; later records
                ' keep them because lvitms is not cleared until the party changes.
                If oldcode1 <> mrsReport.Fields("partycode").Value Then

                    lvitms(0) = mrsReport.Fields("party").Value

                    If ReportFilters(13) = "Y" Then
                        ' Convert.ToString turns a database null into an empty string, so a party
                        ' without this master1 value shows a blank cell.
                        lvitms(1) = Convert.ToString(mrsReport.Fields("Gstin").Value)
                    End If

                End If


                ' Fields(0) is the month number. Each MthNumber entry is a different calendar
                ' month, so every row lands in exactly one of these twelve branches, and the
                ' branch index i is its column position. Cells go to i + 1 for amounts only, 2i +
                ' 1 and 2i + 2 for quantity and amount, i + 2 for PAN/GST with amounts, and 2i + 2
                ' and 2i + 3 with both. For i = 3, quantities on and no PAN/GST, that gives cells
                ' 7 and 8.
                If mrsReport.Fields(0).Value = MthNumber(0) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(1) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        ' A blank footer cell is set to 0 before the first addition so CDbl never
                        ' gets an empty string. In every branch the footer index equals the list
                        ' column index of the cell it totals.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        ' Each cell that is written is also added to the party's running sums,
                        ' which feed the total columns below.
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        ' Qty is placed before Amt, matching the header order.
                        lvitms(1) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(2) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        ' Slot 1 holds the PAN/GST text, so each amount moves one column to the
                        ' right.
                        lvitms(2) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        ' With both flags on, slot 1 is PAN/GST, so this month's pair starts at 2.
                        lvitms(2) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(3) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If

                ElseIf mrsReport.Fields(0).Value = MthNumber(1) Then
                    ' Month index 1 follows the same pattern one step further on: one column later
                    ' for amounts alone, two later where pairs are shown.
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(2) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(3) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(4) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(3) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(4) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(5) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(2) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(3) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        ' With quantities and no PAN/GST, month index 2 takes 2*2+1 = 5 and 6.
                        lvitms(5) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(6) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(4) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(6) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(7) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(3) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(4) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(7) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(8) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(5) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        ' With both flags on, month index 3 takes 2*3+2 = 8 and 9.
                        lvitms(8) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(9) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(4) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(5) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(9) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(10) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(6) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(10) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(11) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(5) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(6) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(11) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(12) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(7) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        ' With both flags on, month index 5 takes 12 and 13, midway through the 24
                        ' paired cells that start at 2.
                        lvitms(12) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(13) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(6) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(7) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(13) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(14) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                        Throw_Total_Footer(14) = FormatAmount(CDbl(Throw_Total_Footer(14)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(8) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(14) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                        Throw_Total_Footer(14) = FormatAmount(CDbl(Throw_Total_Footer(14)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(15) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = FormatAmount(CDbl(Throw_Total_Footer(15)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(7) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(8) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                        Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(15) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = FormatAmount(CDbl(Throw_Total_Footer(15)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(16) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                        Throw_Total_Footer(16) = FormatAmount(CDbl(Throw_Total_Footer(16)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(9) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(16) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                        Throw_Total_Footer(16) = FormatAmount(CDbl(Throw_Total_Footer(16)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(17) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                        Throw_Total_Footer(17) = FormatAmount(CDbl(Throw_Total_Footer(17)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(8) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(9) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(17) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                        Throw_Total_Footer(17) = FormatAmount(CDbl(Throw_Total_Footer(17)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(18) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                        Throw_Total_Footer(18) = FormatAmount(CDbl(Throw_Total_Footer(18)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(10) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(18) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(18))) = 0 Then Throw_Total_Footer(18) = 0
                        Throw_Total_Footer(18) = FormatAmount(CDbl(Throw_Total_Footer(18)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(19) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                        Throw_Total_Footer(19) = FormatAmount(CDbl(Throw_Total_Footer(19)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(9) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(10) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(19) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(19))) = 0 Then Throw_Total_Footer(19) = 0
                        Throw_Total_Footer(19) = FormatAmount(CDbl(Throw_Total_Footer(19)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(20) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                        Throw_Total_Footer(20) = FormatAmount(CDbl(Throw_Total_Footer(20)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(11) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(20) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(20))) = 0 Then Throw_Total_Footer(20) = 0
                        Throw_Total_Footer(20) = FormatAmount(CDbl(Throw_Total_Footer(20)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(21) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                        Throw_Total_Footer(21) = FormatAmount(CDbl(Throw_Total_Footer(21)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(10) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        lvitms(11) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = FormatAmount(CDbl(Throw_Total_Footer(11)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(21) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(21))) = 0 Then Throw_Total_Footer(21) = 0
                        Throw_Total_Footer(21) = FormatAmount(CDbl(Throw_Total_Footer(21)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(22) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                        Throw_Total_Footer(22) = FormatAmount(CDbl(Throw_Total_Footer(22)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(12) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        lvitms(22) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(22))) = 0 Then Throw_Total_Footer(22) = 0
                        Throw_Total_Footer(22) = FormatAmount(CDbl(Throw_Total_Footer(22)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(23) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                        Throw_Total_Footer(23) = FormatAmount(CDbl(Throw_Total_Footer(23)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If


                ElseIf mrsReport.Fields(0).Value = MthNumber(11) Then
                    If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                        ' For the last month with amounts only, the cell is 12, just before the
                        ' total at 13.
                        lvitms(12) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = FormatAmount(CDbl(Throw_Total_Footer(12)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                        lvitms(23) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(23))) = 0 Then Throw_Total_Footer(23) = 0
                        Throw_Total_Footer(23) = FormatAmount(CDbl(Throw_Total_Footer(23)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(24) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                        Throw_Total_Footer(24) = FormatAmount(CDbl(Throw_Total_Footer(24)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                        lvitms(13) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value

                    ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                        ' For the last month with both flags, the cells are 2*11+2 = 24 and 25,
                        ' leaving 26 and 27 for the totals.
                        lvitms(24) = FormatAmount(mrsReport.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(24))) = 0 Then Throw_Total_Footer(24) = 0
                        Throw_Total_Footer(24) = FormatAmount(CDbl(Throw_Total_Footer(24)) + CDbl(mrsReport.Fields("qty").Value), 2)
                        lvitms(25) = FormatAmount(mrsReport.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                        Throw_Total_Footer(25) = FormatAmount(CDbl(Throw_Total_Footer(25)) + CDbl(mrsReport.Fields("amt").Value), 2)
                        PartyQty = PartyQty + mrsReport.Fields("qty").Value
                        PartyAmt = PartyAmt + mrsReport.Fields("amt").Value
                    End If

                End If

                ' The total cells are rewritten on every record from the party's running sums, so
                ' when the row is finally added they hold the whole party's totals. The footer
                ' instead grows by each record's own amt or qty, so after the last record it
                ' equals the sum of all month cells. For a party with 100 in April and 50 in May,
                ' the total cell reads 100 and then 150, and the footer gains 100 and then 50.
                If ReportFilters(13) = "N" And ReportFilters(14) = "N" Then
                    lvitms(13) = FormatAmount(PartyAmt, 2)
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                    Throw_Total_Footer(13) = FormatAmount(CDbl(Throw_Total_Footer(13)) + CDbl(mrsReport.Fields("amt").Value), 2)

                ElseIf ReportFilters(13) = "N" And ReportFilters(14) = "Y" Then
                    ' With quantities and no PAN/GST, the totals sit at 25 and 26, straight after
                    ' the 24 month cells at 1 to 24.
                    lvitms(25) = FormatAmount(PartyQty, 2)
                    If Len(Trim(Throw_Total_Footer(25))) = 0 Then Throw_Total_Footer(25) = 0
                    Throw_Total_Footer(25) = FormatAmount(CDbl(Throw_Total_Footer(25)) + CDbl(mrsReport.Fields("qty").Value), 2)
                    lvitms(26) = FormatAmount(PartyAmt, 2)
                    If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = FormatAmount(CDbl(Throw_Total_Footer(26)) + CDbl(mrsReport.Fields("amt").Value), 2)

                ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "N" Then
                    ' With PAN/GST and amounts only, the months fill 2 to 13, so the total goes to
                    ' 14.
                    lvitms(14) = FormatAmount(PartyAmt, 2)
                    If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                    Throw_Total_Footer(14) = FormatAmount(CDbl(Throw_Total_Footer(14)) + CDbl(mrsReport.Fields("amt").Value), 2)

                ElseIf ReportFilters(13) = "Y" And ReportFilters(14) = "Y" Then
                    lvitms(26) = FormatAmount(PartyQty, 2)
                    If Len(Trim(Throw_Total_Footer(26))) = 0 Then Throw_Total_Footer(26) = 0
                    Throw_Total_Footer(26) = FormatAmount(CDbl(Throw_Total_Footer(26)) + CDbl(mrsReport.Fields("qty").Value), 2)
                    lvitms(27) = FormatAmount(PartyAmt, 2)
                    If Len(Trim(Throw_Total_Footer(27))) = 0 Then Throw_Total_Footer(27) = 0
                    Throw_Total_Footer(27) = FormatAmount(CDbl(Throw_Total_Footer(27)) + CDbl(mrsReport.Fields("amt").Value), 2)
                End If


                WriteListIndexData(MastList, lvitms, 0, 1, 1, 1, mrsReport.Fields("partycode").Value)
                ' A new ListViewItem is built from the whole lvitms array on every record, so
                ' lvitm always reflects what has been gathered so far for the current party.
                lvitm = New ListViewItem(lvitms)

                ' The Tag is "PartyPurchaseTrans;", then the party name from MasterCode2Name, then
                ' filters 3 onward, each followed by ";". The account filters 0 to 2 are left out
                ' and the party name stands in their place.
                lvitm.Tag = "PartyPurchaseTrans;" & MasterData.MasterCode2Name(CLng(mrsReport.Fields("partycode").Value)) & ";"
                For i = 3 To ReportFilters.Count - 1
                    lvitm.Tag = lvitm.Tag & ReportFilters(i) & ";"
                Next

                ' oldcode1 is updated only after the row is built, so the next record's comparison
                ' can detect a change of party.
                oldcode1 = CLng(mrsReport.Fields("partycode").Value)

                If oldcode1 = 999999999999999999 Or oldcode1 <> mrsReport.Fields("partycode").Value Then
                    MastList.Items.Add(lvitm)
                End If
                mrsReport.MoveNext()
            End While
            ' The last party never meets a code change, so its row is added here after the loop.
            MastList.Items.Add(lvitm)
        End If

        ' The recordset is closed before the list is unfrozen; the abort path inside the loop does
        ' the same steps.
        mrsReport.Close()
        MastList.EndUpdate()


        ' Both flags are set True on completion, just as on the early exit, and the progress bar
        ' is hidden. DoEvents processes pending window messages before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
