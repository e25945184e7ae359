' Builds a monthly item-wise sales report in a ListView: per item, a quantity cell and optionally
' an amount cell for each month of the range, then row totals, with column sums kept in
' Throw_Total_Footer. A call either hands off to loadSalesItemWiseStandardMonthly_Nepal, only
' raises AppGlobals.reportAbort when a build is loaded and RefreshReport is ticked, or starts a
' build. A build lays out month columns, runs one grouped query over tran2 with date, branch,
' item, account and MC conditions, and walks records ordered by item, writing an item's row when
' the code changes or records end. Cells are placed by matching header text, so columns come
' first.
Imports DenClass
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Partial Public Class SalePurchaseModule


    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is the item mode, with 1 the group name and 2 the
    ''' item or category name. Slot 3 is the account mode, with 4 the group and 5 the account or
    ''' category name. Slot 6 is the MC mode, with 7 the group and 8 the MC name. Slots 9 and 10 are
    ''' the From and To values, 12 picks the unit column, 13 is "Y" to add amount columns, 14 picks
    ''' the amount source, and 11 is only copied into row tags.
    ''' </summary>
    Public Sub loadSalesItemWiseStandardMonthly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As [String](), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Every test against Comp_CompanyDateType_BS below compares with the value of
        ' CompanyDateTypeAD, which this constant holds. The header names, the date condition and
        ' the cell matching all branch on this same test, so they stay consistent with one
        ' another.
        Const Comp_CompanyDateType_BS As String = CompanyDateTypeAD

        ' When the date type matches that value and the country is "Nepal",
        ' loadSalesItemWiseStandardMonthly_Nepal builds the whole report from the same ByRef
        ' arguments and nothing below runs. Past this point, a matching date type therefore means
        ' a country other than "Nepal".
        If (AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_BS And AppGlobals.Comp_Country = "Nepal") Then


            loadSalesItemWiseStandardMonthly_Nepal(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)


        Else

            ' A call with RefreshReport ticked while ReportReload is True, as a build leaves it,
            ' does not rebuild. It only raises the abort flag, hides the bar and lets pending
            ' window messages run, so a build still looping sees reportAbort at its next record.
            ' Any other call starts a fresh build.
            If RefreshReport.Checked = True And ReportReload = True Then
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False
                Application.DoEvents()

            Else

                ' ReportReload is set before anything else in a build, so through ByRef the caller
                ' sees that a report is loaded and the next ticked refresh takes the stop path
                ' above. Nothing in this method sets it back to False.
                ReportReload = True

                LableHading.Text = "Item Wise Sales (Monthly)"


                ' Columns are cleared along with the items because the row builder finds each cell
                ' by reading MastList.Columns text at a running index. Columns left from an
                ' earlier layout would shift that index.
                MastList.Items.Clear()
                MastList.Columns.Clear()
                MastList.Refresh()


                ' Throw_Total_Footer is later used as a running total per column, indexed exactly
                ' like MastList columns. It needs a slot for every column this build adds: up to
                ' index 27 when the unit column, all 24 month columns and both totals are shown.
                fillReportHeaderFooterCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

                ' No branch condition is added when ReportBranchName is "ALL", or when
                ' ReportBranchGroup is neither "ONE" nor "GROUP". The clause carries its own
                ' leading " and ", so it can follow the date condition directly.
                ' GetSingleFieldValue gets False for one branch and True for a group, and must
                ' return text that fits inside IN (...).
                Dim tranbSeriesCode As String = ""
                If AppGlobals.ReportBranchName <> "ALL" Then
                    If AppGlobals.ReportBranchGroup = "ONE" Then
                        tranbSeriesCode = tranbSeriesCode & " and seriescode in (" & GetSingleFieldValue(AppGlobals.ReportBranchName, False) & " ) "
                    ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                        tranbSeriesCode = tranbSeriesCode & " and seriescode in (" & GetSingleFieldValue(AppGlobals.ReportBranchName, True) & " ) "
                    End If
                End If

                ' Only the account GROUP mode uses this code list. It is placed in front of " -1 "
                ' in the account filter, so, like the other group lists, it should be empty or end
                ' with a comma.
                Dim sgroupcode As String = ""
                If ReportFilters(3) = "GROUP" Then
                    sgroupcode = GetMasterGroupCodeSelected(ReportFilters(4), False)
                End If


                ' prevItemCode holds the code of the item whose figures are being gathered, and
                ' zero means none yet. It drives both the While test and the row-writing test, so
                ' an empty recordset ends the loop before its first pass and no rows are added.
                Dim prevItemCode As Double = 0
                Dim a As Integer = 0
                ' x is the next free slot in ArrayMonthsNames. It grows by one for each Qty header
                ' and by one more for each Amt header.
                Dim x As Integer = 0
                Dim valtestStr As String = ""

                ' ColArray is the cell buffer for one list row; it is sized further down and
                ' reused for each item.
                Dim ColArray() As String

                ' valtestStr becomes the date part of the WHERE clause. It is built from the same
                ' From and To values that name the month columns: by the BS helper when the date
                ' type matches the constant, and by the Miti helper otherwise.
                If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_BS Then
                    valtestStr = GetQueryDateBS(ReportFilters(9), ReportFilters(10))


                Else
                    valtestStr = GetQueryDateMiti(ReportFilters(9), ReportFilters(10))
                End If


                ' The column order fixes the index layout the row builder relies on. Index 0 is
                ' the item name and 1 the unit if one is chosen, followed by the month columns,
                ' then Total Qty and, when amounts are on, Total Amt.
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

                ' A ReportFilters(12) value other than "Main", "Alternate" or "Sub" adds no unit
                ' column. The row builder tests the same three values, so the cell indexes still
                ' line up.
                If ReportFilters(12) = "Main" Then
                    MastList.Columns.Add("Main Unit", 90, HorizontalAlignment.Left)
                ElseIf ReportFilters(12) = "Alternate" Then
                    MastList.Columns.Add(" Alt Unit", 90, HorizontalAlignment.Left)
                ElseIf ReportFilters(12) = "Sub" Then
                    MastList.Columns.Add(" Sub Unit", 90, HorizontalAlignment.Left)
                End If


                ' The array has 25 slots (0 to 24). At most twelve months are listed, with two
                ' headers each when amounts are on, so at most 24 slots are filled; unused slots
                ' stay Nothing and are skipped when columns are added.
                Dim ArrayMonthsNames(24) As String
                If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_BS Then

                    ' Month numbers run 1 to 12, and the listing starts at the From month. If From
                    ' is above 3 and To above 4, or both are under 4, one run lists From to To. If
                    ' From is above 3 and To under 4, the list wraps from From to 12 and then from
                    ' 1 to To; anything else is again one run. For example, 10 to 2 gives 10, 11,
                    ' 12, 1, 2 (five months, or ten headers with amounts), while 2 to 6 gives 2
                    ' through 6.
                    If ConvertYearShortCodeBS(ReportFilters(9)) > 3 And ConvertYearShortCodeBS(ReportFilters(10)) > 4 Then
                        For a = ConvertYearShortCodeBS(ReportFilters(9)) To ConvertYearShortCodeBS(ReportFilters(10))
                            ' Each month adds a " Qty." header, followed straight away by an "
                            ' Amt." header when amounts are on, so a month's two columns sit side
                            ' by side.
                            ArrayMonthsNames(x) = GetBSMonthName(a) & " Qty."
                            x = x + 1

                            If ReportFilters(13) = "Y" Then
                                ArrayMonthsNames(x) = GetBSMonthName(a) & " Amt."
                                x = x + 1
                            End If

                        Next a
                    ElseIf ConvertYearShortCodeBS(ReportFilters(9)) < 4 And ConvertYearShortCodeBS(ReportFilters(10)) < 4 Then
                        For a = ConvertYearShortCodeBS(ReportFilters(9)) To ConvertYearShortCodeBS(ReportFilters(10))
                            ArrayMonthsNames(x) = GetBSMonthName(a) & " Qty."
                            x = x + 1

                            If ReportFilters(13) = "Y" Then
                                ArrayMonthsNames(x) = GetBSMonthName(a) & " Amt."
                                x = x + 1
                            End If

                        Next a
                    Else

                        ' This is the wrap case. From 5 and To 3 lists 5 to 12 and then 1 to 3,
                        ' eleven months. From 4 and To 3 lists all twelve, the most the header
                        ' array holds.
                        If ConvertYearShortCodeBS(ReportFilters(9)) > 3 And ConvertYearShortCodeBS(ReportFilters(10)) < 4 Then
                            Dim fromval As Integer = ConvertYearShortCodeBS(ReportFilters(9))

                            For a = fromval To 12
                                ArrayMonthsNames(x) = GetBSMonthName(a) & " Qty."
                                x = x + 1

                                If ReportFilters(13) = "Y" Then
                                    ArrayMonthsNames(x) = GetBSMonthName(a) & " Amt."
                                    x = x + 1
                                End If

                            Next a


                            Dim toval As Integer = ConvertYearShortCodeBS(ReportFilters(10))
                            For a = 1 To toval
                                ArrayMonthsNames(x) = GetBSMonthName(a) & " Qty."
                                x = x + 1

                                If ReportFilters(13) = "Y" Then
                                    ArrayMonthsNames(x) = GetBSMonthName(a) & " Amt."
                                    x = x + 1
                                End If
                            Next a

                        Else
                            ' This run is reached when From is under 4 and To is 4 or more, as in
                            ' 2 to 6, or when To is exactly 4 and From is above 3. There, 4 to 4
                            ' gives one month and 6 to 4 gives none.
                            For a = ConvertYearShortCodeBS(ReportFilters(9)) To ConvertYearShortCodeBS(ReportFilters(10))
                                ArrayMonthsNames(x) = GetBSMonthName(a) & " Qty."
                                x = x + 1

                                If ReportFilters(13) = "Y" Then
                                    ArrayMonthsNames(x) = GetBSMonthName(a) & " Amt."
                                    x = x + 1
                                End If
                            Next a
                        End If

                    End If

                Else
                    ' The same four cases as the BS branch apply here, with months converted by
                    ' ConvertMonthShortCodeMiti and named by GetMonthNameMiti. A From above To
                    ' inside a one-run case, such as 7 to 5 in the first case, makes the loop run
                    ' zero times, so only the item, unit and total columns appear.
                    If ConvertMonthShortCodeMiti(ReportFilters(9)) > 3 And ConvertMonthShortCodeMiti(ReportFilters(10)) > 4 Then
                        For a = ConvertMonthShortCodeMiti(ReportFilters(9)) To ConvertMonthShortCodeMiti(ReportFilters(10))
                            ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Qty."
                            x = x + 1
                            If ReportFilters(13) = "Y" Then
                                ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Amt."
                                x = x + 1
                            End If

                        Next a
                    ElseIf ConvertMonthShortCodeMiti(ReportFilters(9)) < 4 And ConvertMonthShortCodeMiti(ReportFilters(10)) < 4 Then
                        For a = ConvertMonthShortCodeMiti(ReportFilters(9)) To ConvertMonthShortCodeMiti(ReportFilters(10))
                            ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Qty."
                            x = x + 1
                            If ReportFilters(13) = "Y" Then
                                ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Amt."
                                x = x + 1
                            End If

                        Next a
                    Else

                        ' The wrap works as in the BS branch: From 10 and To 3 lists 10, 11, 12
                        ' and then 1, 2, 3, six months.
                        If ConvertMonthShortCodeMiti(ReportFilters(9)) > 3 And ConvertMonthShortCodeMiti(ReportFilters(10)) < 4 Then
                            Dim fromval As Integer = ConvertMonthShortCodeMiti(ReportFilters(9))

                            For a = fromval To 12
                                ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Qty."
                                x = x + 1

                                If ReportFilters(13) = "Y" Then
                                    ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Amt."
                                    x = x + 1
                                End If

                            Next a

                            Dim toval As Integer = ConvertMonthShortCodeMiti(ReportFilters(10))
                            For a = 1 To toval
                                ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Qty."
                                x = x + 1

                                If ReportFilters(13) = "Y" Then
                                    ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Amt."
                                    x = x + 1
                                End If
                            Next a

                        Else

                            For a = ConvertMonthShortCodeMiti(ReportFilters(9)) To ConvertMonthShortCodeMiti(ReportFilters(10))
                                ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Qty."
                                x = x + 1

                                If ReportFilters(13) = "Y" Then
                                    ArrayMonthsNames(x) = GetMonthNameMiti(a, False) & " Amt."
                                    x = x + 1
                                End If
                            Next a
                        End If

                    End If

                End If

                ' One right-aligned column is added per filled slot, in listing order. Slots left
                ' Nothing are skipped, and by VB string comparison so are empty strings. The
                ' column count is therefore twice the month count with amounts, and equal to it
                ' without.
                For c As Integer = 0 To UBound(ArrayMonthsNames)
                    If ArrayMonthsNames(c) <> Nothing Then
                        MastList.Columns.Add(ArrayMonthsNames(c), 120, HorizontalAlignment.Right)
                    End If

                Next c


                ' The totals follow the month columns. Total Amt exists only when
                ' ReportFilters(13) is "Y", matching the extra cell the row builder writes in that
                ' case.
                MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)


                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Total Amt", 70, HorizontalAlignment.Right)
                End If

                SetListItemProperty(MastList)

                Dim colIndex As Integer = 0


                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                ' The buffer has 101 slots, more than the 28 cells a row can need: item, unit, 24
                ' months and two totals. The whole array is handed to New ListViewItem when a row
                ' is added.
                ReDim ColArray(100)


                ' Drawing stays suspended from here until EndUpdate. Both ways out of the loop,
                ' the abort exit and the normal end, call EndUpdate so the list is repainted.
                MastList.BeginUpdate()
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True


                Dim itemCode As Double = 0
                Dim saaqty As Double = 0
                Dim baaqty As Double = 0
                Dim totQty As Double = 0
                Dim saaamt As Double = 0
                Dim baaamt As Double = 0
                Dim netAmt As Double = 0

                Dim prvItm As String = ""
                Dim pcba As String = ""
                Dim pabaa As String = ""
                Dim pasaa As String = ""

                ' These are the row totals, recomputed from the twelve month accumulators each
                ' time a row is written.
                Dim Total_TQty As Double = 0
                Dim Total_TAMT As Double = 0

                ' These are the quantity and amount accumulators for the item being gathered. They
                ' are named after calendar months but keyed by month number, so the variable for
                ' month 4 fills the "April" column in one naming and the "Shrawan" column in the
                ' other. They are added to while one item's records come in, and zeroed after its
                ' row is written.
                Dim April_TQty As Double = 0
                Dim April_TAMT As Double = 0
                Dim Maay_TQty As Double = 0
                Dim Maay_TAMT As Double = 0
                Dim June_TQty As Double = 0
                Dim June_TAMT As Double = 0
                Dim July_TQty As Double = 0
                Dim July_TAMT As Double = 0
                Dim August_TQty As Double = 0
                Dim August_TAMT As Double = 0
                Dim September_TQty As Double = 0
                Dim September_TAMT As Double = 0
                Dim October_TQty As Double = 0
                Dim October_TAMT As Double = 0
                Dim November_TQty As Double = 0
                Dim November_TAMT As Double = 0
                Dim December_TQty As Double = 0
                Dim December_TAMT As Double = 0
                Dim January_TQty As Double = 0
                Dim January_TAMT As Double = 0
                Dim February_TQty As Double = 0
                Dim February_TAMT As Double = 0
                Dim March_TQty As Double = 0
                Dim March_TAMT As Double = 0

                Dim prCode As Double = 0

                Dim gsaaBasicAmt As Double = 0
                Dim gsaaCOGSamt As Double = 0


                Dim SDate1 As Integer = ConvertMonthShortCodeMiti(ReportFilters(9))
                Dim TDate1 As Integer = ConvertMonthShortCodeMiti(ReportFilters(10))

                Dim amtColumn As String = "v151"
                If ReportFilters(14) = "Item Basic Amount" Then
                    amtColumn = "v45"
                End If

                ' The header captions echo the filters. A mode value not listed here leaves that
                ' label as fillReportHeaderFooterCaption left it.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Item : All Items "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Item : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "CAategory Name : " & ReportFilters(2)
                End If

                If ReportFilters(3) = "ONE" Then
                    Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
                ElseIf ReportFilters(3) = "GROUP" Then
                    Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
                ElseIf ReportFilters(3) = "ALL" Then
                    Lbl_Header4.Text = "Account : All Accounts "
                ElseIf ReportFilters(3) = "SELECTED" Then
                    Lbl_Header4.Text = "Account : Selected"
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
                End If

                ' The MC captions cover ONE, GROUP, ALL and SELECTED, the same modes the MC query
                ' filter handles. The account captions also cover CATEGORY, which the account
                ' filter handles too.
                If ReportFilters(6) = "ONE" Then
                    Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
                ElseIf ReportFilters(6) = "GROUP" Then
                    Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
                ElseIf ReportFilters(6) = "ALL" Then
                    Lbl_Header3.Text = "MC : All MCs "
                ElseIf ReportFilters(6) = "SELECTED" Then
                    Lbl_Header3.Text = "MC : Selected"
                End If

                Lbl_Header5.Text = "From : " & ReportFilters(9) & " To : " & ReportFilters(10)

                ' The same mitiMonth1 text goes into SELECT, GROUP BY and ORDER BY, so the grouped
                ' month expression is identical to the selected one.
                Dim mitiMonth1 As String = ""
                If AppDataModel = "Acc_Model" Then
                    mitiMonth1 = "'m'"
                Else
                    mitiMonth1 = "M"
                End If


                ' The query yields one record per month, item, mastercode2 and unit codes (v4, v7,
                ' v10), with the sale and return sums. TranMonth is selected first, which is why
                ' the month dispatch later reads it as Fields(0).
                Dim strTRAN2 As String
                strTRAN2 = " SELECT "
                strTRAN2 = strTRAN2 & "   DatePart(" & mitiMonth1 & ", t.dated) AS TranMonth,"

                strTRAN2 = strTRAN2 & "  t.mastercode2,"
                strTRAN2 = strTRAN2 & "  t.mastercode1,"

                ' Correlated lookups fetch the item name and the three unit names from master1 by
                ' code. Each depends only on a grouped column, so it can stand beside the SUMs.
                strTRAN2 = strTRAN2 & "   (SELECT Name FROM master1 WHERE Code = t.mastercode1) AS iname,"
                strTRAN2 = strTRAN2 & "    (SELECT Name FROM master1 WHERE Code = t.v4) AS munit,"
                strTRAN2 = strTRAN2 & "    (SELECT Name FROM master1 WHERE Code = t.v7) AS aunit,"
                strTRAN2 = strTRAN2 & "   (SELECT Name FROM master1 WHERE Code = t.v10) AS sunit,"

                ' IIF splits each SUM by vchtype, with the other side adding 0. Rows of vchtype 9
                ' feed saleqty, saleamt, itmBasicamt and cog, and rows of vchtype 3 feed the two
                ' return sums. saleamt and cog are the same v151 sum, and the row code reads cog.
                strTRAN2 = strTRAN2 & " SUM(IIF(t.vchtype = 9, t.v145, 0)) AS saleqty,"
                strTRAN2 = strTRAN2 & "   SUM(IIF(t.vchtype = 3, t.v145, 0)) AS saleReturnqty,"
                strTRAN2 = strTRAN2 & "    SUM(IIF(t.vchtype = 9, t.v151, 0)) AS saleamt,"
                strTRAN2 = strTRAN2 & "    SUM(IIF(t.vchtype = 3, t.v151, 0)) AS saleReturnamt,"
                strTRAN2 = strTRAN2 & "    SUM(IIF(t.vchtype = 9, t.v45, 0))  AS itmBasicamt,"
                strTRAN2 = strTRAN2 & "    SUM(IIF(t.vchtype = 9, t.v151, 0)) AS cog"
                strTRAN2 = strTRAN2 & " FROM tran2 AS t"

                strTRAN2 = strTRAN2 & "      WHERE"

                strTRAN2 = strTRAN2 & "      t.trantype = 1"
                strTRAN2 = strTRAN2 & "    AND t.vchtype IN (9,3)"


                ' valtestStr follows "and " directly, so it must be a complete condition.
                ' tranbSeriesCode is either empty or starts with its own " and ".
                strTRAN2 = strTRAN2 & "    and " & valtestStr & tranbSeriesCode


                If ReportFilters(0) = "ONE" Then


                    ' Single quotes in the name are doubled so the value stays one SQL string
                    ' literal. An item matches by name or by alias, so a name that is also another
                    ' item's alias brings in both items.
                    strTRAN2 = strTRAN2 & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "

                ElseIf ReportFilters(0) = "GROUP" Then
                    ' The group list is placed straight in front of "-1", so
                    ' GetItemGroupCodeSelected must return codes ending in a comma, or nothing.
                    ' That gives text such as "(12,15,-1)" or "(-1)".
                    strTRAN2 = strTRAN2 & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodeSelected(ReportFilters(1)) & "-1)) "

                ElseIf ReportFilters(0) = "ALL" Then
                    strTRAN2 = strTRAN2 & ""

                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedItem is inserted as is, so it must already be a comma-separated
                    ' list of codes. The same holds for TempSelectedAccount and TempSelectedMC
                    ' below.
                    strTRAN2 = strTRAN2 & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' MasterData.MasterName2Code turns the category name into a code, and items
                    ' are taken from mastercategory rows with that catecode.
                    strTRAN2 = strTRAN2 & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"

                End If

                If ReportFilters(3) = "ONE" Then

                    ' Like the group, selected and category branches, this one takes the account's
                    ' sales and returns alike.
                    strTRAN2 = strTRAN2 & " and  vchcode in (select vchcode  from tran1 where " & _
                    "v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "')) and vchtype in (9,3)  )  "


                ElseIf ReportFilters(3) = "GROUP" Then
                    ' Account conditions act through the voucher: a tran2 row is kept when its
                    ' vchcode belongs to a tran1 voucher whose v1 is in the chosen account set.
                    ' "ALL" has no branch here and adds no condition.
                    strTRAN2 = strTRAN2 & " and  vchcode in (select vchcode  from tran1 where " & _
                              "v1 in (select code from master1 where mastertype=2 and parentgrp in (" & sgroupcode & " -1 ) )) "

                ElseIf ReportFilters(3) = "SELECTED" Then
                    strTRAN2 = strTRAN2 & " and  vchcode in (select vchcode  from tran1 where " & _
                            "v1 in (" & AppGlobals.TempSelectedAccount & ")) "
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    strTRAN2 = strTRAN2 & " and  vchcode in (select vchcode  from tran1 where " & _
                                                  "v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "

                End If

                ' MC conditions test mastercode2 on the tran2 row itself. There is no CATEGORY
                ' mode here, so that value adds no condition.
                If ReportFilters(6) = "ONE" Then
                    strTRAN2 = strTRAN2 & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "

                ElseIf ReportFilters(6) = "GROUP" Then
                    strTRAN2 = strTRAN2 & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodeSelected(ReportFilters(7)) & "-1)) "
                ElseIf ReportFilters(6) = "ALL" Then
                    strTRAN2 = strTRAN2 & ""
                ElseIf ReportFilters(6) = "SELECTED" Then
                    strTRAN2 = strTRAN2 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                End If

                ' Because mastercode2 and the unit codes are grouped as well, one item can return
                ' several records for the same month. The loop adds these into the same month
                ' accumulator.
                strTRAN2 = strTRAN2 & "      GROUP BY"
                strTRAN2 = strTRAN2 & "    DatePart(" & mitiMonth1 & ", t.dated),"

                strTRAN2 = strTRAN2 & "        t.mastercode1,"
                strTRAN2 = strTRAN2 & "       t.mastercode2,"
                strTRAN2 = strTRAN2 & "        t.v4,"
                strTRAN2 = strTRAN2 & "        t.v7,"
                strTRAN2 = strTRAN2 & "       t.v10"

                ' Ordering by item first is what the loop depends on. Records of one item arrive
                ' together, so a change in mastercode1 means the previous item is finished; within
                ' an item the month order does not matter, since each month has its own
                ' accumulator.
                strTRAN2 = strTRAN2 & "      ORDER BY"
                strTRAN2 = strTRAN2 & "  t.mastercode1  , DatePart(" & mitiMonth1 & ", t.dated)"


                Dim ReportstockRS As New ADODB.Recordset

                ' RunSqlQueryReturn is given the finished text and the value 1, and the recordset
                ' it returns replaces the one created above.
                ReportstockRS = QueryExecutor.RunSqlQueryReturn(strTRAN2, 1)

                ' reccnt is not declared in this method. It counts records for the progress bar
                ' and starts at 1, so the first record already shows progress.
                reccnt = 1

                Dim tmpMonthItem As String = ""
                Dim tmpMonthItemPrev As String = ""

                Dim stockDays As Long = 0
                Dim saleDays As Long = 0
                Dim pcc As Integer = 0

                ' One pass more after the last record writes the last item's row, as a change of
                ' item writes the row of the one before it.
                While ReportstockRS.EOF = False Or prevItemCode <> 0
                    ' On the extra pass after the last record, reading is skipped and only the
                    ' row-writing step below runs.
                    If Not ReportstockRS.EOF Then
                    tmpMonthItem = 0
                    tmpMonthItem = ReportstockRS.Fields("TranMonth").Value & "_" & ReportstockRS.Fields("mastercode1").Value
                    pcc = 0

                    ' The loop stops at the next record once AppGlobals.reportAbort is set. The flag
                    ' is left True when a run ends, so the caller must clear it before another
                    ' run, or the loop exits on the first record.
                    If AppGlobals.reportAbort Then
                        ' EndUpdate balances BeginUpdate before leaving. Rows already added stay
                        ' in the list, the pending item's row is not written, and the footer sums
                        ' cover only the rows written so far.
                        MastList.EndUpdate()
                        PrgressBar.Visible = False
                        Exit Sub

                    End If

                    ' With 4 records the bar reads 25, 50, 75 and 100. With 3 it reads 33, 67 and
                    ' 100, once the Double is rounded into the Integer Value.
                    PrgressBar.Value = (reccnt / ReportstockRS.RecordCount) * 100

                    reccnt = reccnt + 1

                    tmpMonthItemPrev = tmpMonthItemPrev & "," & tmpMonthItem
                    End If

                    ' A finished item is written when one is pending and either the records have
                    ' run out or the current record belongs to another item. AndAlso and OrElse
                    ' keep Fields from being read at EOF, where ADO raises an error. This runs
                    ' before the new record's fields are read, so prvItm, the unit names and
                    ' prCode still describe the finished item.
                    If prevItemCode <> 0 AndAlso (ReportstockRS.EOF OrElse prevItemCode <> ReportstockRS.Fields("mastercode1").Value) Then
                        ' These are the cells the row builder may leave unset; the unit, month and
                        ' total cells are set again below for each row.
                        ColArray(0) = ""
                        ColArray(1) = ""
                        ColArray(2) = ""
                        ColArray(3) = ""
                        ColArray(4) = ""
                        ColArray(5) = ""
                        ColArray(6) = ""
                        ColArray(7) = ""
                        ColArray(8) = ""
                        ColArray(9) = ""
                        ColArray(10) = ""
                        ColArray(11) = ""
                        ColArray(12) = ""
                        ColArray(13) = ""
                        ColArray(14) = ""
                        ColArray(15) = ""
                        ColArray(16) = ""
                        ColArray(17) = ""
                        ColArray(18) = ""
                        ColArray(19) = ""
                        ColArray(20) = ""


                        ' Cell 0 is the item name. When a unit column exists, cell 1 is the unit
                        ' name of the kind ReportFilters(12) chose, taken from the last record
                        ' read for the item.
                        colIndex = 0
                        ColArray(colIndex) = prvItm
                        colIndex = colIndex + 1
                        If ReportFilters(12) = "Main" Then
                            ColArray(colIndex) = pcba
                            colIndex = colIndex + 1
                        ElseIf ReportFilters(12) = "Alternate" Then
                            ColArray(colIndex) = pabaa
                            colIndex = colIndex + 1
                        ElseIf ReportFilters(12) = "Sub" Then
                            ColArray(colIndex) = pasaa
                            colIndex = colIndex + 1
                        End If

                        ' Each pass matches the header text at colIndex against twelve fixed month
                        ' checks, from month 4 round to month 3; a match fills the cell, adds to
                        ' the footer and moves colIndex on. When every header matches a check,
                        ' each pass fills at least one cell, so 25 passes cover up to 24 month
                        ' cells. For columns February, March, April, May, pass one fills February
                        ' and March (their checks come last), pass two fills April and May, and
                        ' later passes see "Total Qty" and change nothing.
                        For aa As Integer = 0 To UBound(ArrayMonthsNames)

                            If AppGlobals.Comp_CompanyDateType = Comp_CompanyDateType_BS Then
                                ' This branch runs under the same date-type test that chose
                                ' GetBSMonthName for the headers. It pairs April_ accumulators
                                ' with "Shrawan" through March_ with "Asar". A header must equal
                                ' the check text exactly, trailing period included, or its cell is
                                ' never filled and colIndex stops there.
                                If MastList.Columns(colIndex).Text = "Shrawan Qty." Then
                                    ColArray(colIndex) = FormatRound(April_TQty, 2)

                                    ' A blank footer slot is set to 0 first so CDbl can read it.
                                    ' The slot then holds the running column sum as rounded text,
                                    ' so item values of 3 and 4.5 leave a sum of 7.5.
                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + April_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                ' The amount checks run only when amounts are on. Otherwise no Amt
                                ' column exists, and the next month's Qty column follows directly.
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Shrawan Amt." Then
                                        ColArray(colIndex) = FormatRound(April_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + April_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If


                                If MastList.Columns(colIndex).Text = "Bhadra Qty." Then
                                    ColArray(colIndex) = FormatRound(Maay_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + Maay_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Bhadra Amt." Then
                                        ColArray(colIndex) = FormatRound(Maay_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + Maay_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If
                                If MastList.Columns(colIndex).Text = "Aswin Qty." Then
                                    ColArray(colIndex) = FormatRound(June_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + June_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Aswin Amt." Then
                                        ColArray(colIndex) = FormatRound(June_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + June_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Kartik Qty." Then
                                    ColArray(colIndex) = FormatRound(July_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + July_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Kartik Amt." Then
                                        ColArray(colIndex) = FormatRound(July_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + July_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Mansir Qty." Then
                                    ColArray(colIndex) = FormatRound(August_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + August_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Mansir Amt." Then
                                        ColArray(colIndex) = FormatRound(August_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + August_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Paush Qty." Then
                                    ColArray(colIndex) = FormatRound(September_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + September_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Paush Amt." Then
                                        ColArray(colIndex) = FormatRound(September_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + September_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Magh Qty." Then
                                    ColArray(colIndex) = FormatRound(October_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + October_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Magh Amt." Then
                                        ColArray(colIndex) = FormatRound(October_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + October_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Falgun Qty." Then
                                    ColArray(colIndex) = FormatRound(November_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + November_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Falgun Amt." Then
                                        ColArray(colIndex) = FormatRound(November_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + November_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Chaitra Qty." Then
                                    ColArray(colIndex) = FormatRound(December_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + December_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Chaitra Amt." Then
                                        ColArray(colIndex) = FormatRound(December_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + December_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Baishakh Qty." Then
                                    ColArray(colIndex) = FormatRound(January_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + January_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Baishakh Amt." Then
                                        ColArray(colIndex) = FormatRound(January_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + January_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Jestha Qty." Then
                                    ColArray(colIndex) = FormatRound(February_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + February_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Jestha Amt." Then
                                        ColArray(colIndex) = FormatRound(February_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + February_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "Asar Qty." Then
                                    ColArray(colIndex) = FormatRound(March_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + March_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "Asar Amt." Then
                                        ColArray(colIndex) = FormatRound(March_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + March_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If


                            Else
                                ' This branch uses calendar names from "April" to "March". Headers
                                ' made by GetMonthNameMiti(a, False) need exactly these spellings,
                                ' and each accumulator fills the column of the month it is named
                                ' after.
                                If MastList.Columns(colIndex).Text = "April Qty." Then
                                    ColArray(colIndex) = FormatRound(April_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + April_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "April Amt." Then
                                        ColArray(colIndex) = FormatRound(April_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + April_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "May Qty." Then
                                    ColArray(colIndex) = FormatRound(Maay_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + Maay_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "May Amt." Then
                                        ColArray(colIndex) = FormatRound(Maay_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + Maay_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If
                                If MastList.Columns(colIndex).Text = "June Qty." Then
                                    ColArray(colIndex) = FormatRound(June_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + June_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "June Amt." Then
                                        ColArray(colIndex) = FormatRound(June_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + June_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "July Qty." Then
                                    ColArray(colIndex) = FormatRound(July_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + July_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "July Amt." Then
                                        ColArray(colIndex) = FormatRound(July_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + July_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "August Qty." Then
                                    ColArray(colIndex) = FormatRound(August_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + August_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "August Amt." Then
                                        ColArray(colIndex) = FormatRound(August_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + August_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "September Qty." Then
                                    ColArray(colIndex) = FormatRound(September_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + September_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "September Amt." Then
                                        ColArray(colIndex) = FormatRound(September_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + September_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "October Qty." Then
                                    ColArray(colIndex) = FormatRound(October_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + October_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "October Amt." Then
                                        ColArray(colIndex) = FormatRound(October_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + October_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "November Qty." Then
                                    ColArray(colIndex) = FormatRound(November_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + November_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "November Amt." Then
                                        ColArray(colIndex) = FormatRound(November_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + November_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "December Qty." Then
                                    ColArray(colIndex) = FormatRound(December_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + December_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "December Amt." Then
                                        ColArray(colIndex) = FormatRound(December_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + December_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "January Qty." Then
                                    ColArray(colIndex) = FormatRound(January_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + January_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "January Amt." Then
                                        ColArray(colIndex) = FormatRound(January_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + January_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "February Qty." Then
                                    ColArray(colIndex) = FormatRound(February_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + February_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "February Amt." Then
                                        ColArray(colIndex) = FormatRound(February_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + February_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If

                                If MastList.Columns(colIndex).Text = "March Qty." Then
                                    ColArray(colIndex) = FormatRound(March_TQty, 2)

                                    If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                        Throw_Total_Footer(colIndex) = 0
                                    End If

                                    Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + March_TQty, 2)
                                    colIndex = colIndex + 1


                                End If
                                If ReportFilters(13) = "Y" Then
                                    If MastList.Columns(colIndex).Text = "March Amt." Then
                                        ColArray(colIndex) = FormatRound(March_TAMT, 2)

                                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                            Throw_Total_Footer(colIndex) = 0
                                        End If

                                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + March_TAMT, 2)
                                        colIndex = colIndex + 1


                                    End If
                                End If
                            End If
                        Next aa

                        ' The totals add all twelve accumulators, not only the months shown. They
                        ' equal the sum of the shown cells when the query returns only months
                        ' inside the header range.
                        Total_TQty = April_TQty + Maay_TQty + June_TQty + July_TQty + August_TQty + September_TQty + October_TQty + November_TQty + December_TQty + January_TQty + February_TQty + March_TQty

                        Total_TAMT = April_TAMT + Maay_TAMT + June_TAMT + July_TAMT + August_TAMT + September_TAMT + October_TAMT + November_TAMT + December_TAMT + January_TAMT + February_TAMT + March_TAMT

                        ' Whatever number of month cells came before, colIndex now points at Total
                        ' Qty. The totals feed the footer the same way the month cells do.
                        ColArray(colIndex) = FormatRound(Total_TQty, 2)

                        If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                            Throw_Total_Footer(colIndex) = 0
                        End If

                        Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + Total_TQty, 2)
                        colIndex = colIndex + 1

                        If ReportFilters(13) = "Y" Then
                            ColArray(colIndex) = FormatRound(Total_TAMT, 2)

                            If Len(Trim(Throw_Total_Footer(colIndex))) = 0 Then
                                Throw_Total_Footer(colIndex) = 0
                            End If

                            Throw_Total_Footer(colIndex) = FormatRound(CDbl(Throw_Total_Footer(colIndex)) + Total_TAMT, 2)
                            colIndex = colIndex + 1
                        End If


                        ' Clearing the names and zeroing the sums lets the next item start empty.
                        ' If its first record has a DBNull name or unit, that cell stays blank
                        ' instead of showing the finished item's text.
                        prvItm = ""
                        pcba = ""
                        pabaa = ""
                        pasaa = ""

                        April_TQty = 0
                        April_TAMT = 0
                        Maay_TQty = 0
                        Maay_TAMT = 0
                        June_TQty = 0
                        June_TAMT = 0
                        July_TQty = 0
                        July_TAMT = 0
                        August_TQty = 0
                        August_TAMT = 0
                        September_TQty = 0
                        September_TAMT = 0
                        October_TQty = 0
                        October_TAMT = 0
                        November_TQty = 0
                        November_TAMT = 0
                        December_TQty = 0
                        December_TAMT = 0
                        January_TQty = 0
                        January_TAMT = 0
                        February_TQty = 0
                        February_TAMT = 0
                        March_TQty = 0
                        March_TAMT = 0

                        Total_TQty = 0
                        Total_TAMT = 0


                        saaqty = 0
                        baaqty = 0
                        totQty = 0

                        saaamt = 0
                        baaamt = 0
                        netAmt = 0


                        gsaaBasicAmt = 0
                        gsaaCOGSamt = 0

                        FillRowarray(MastList, ColArray, 0, 1, 1, 1, 0)

                        Dim mItm As ListViewItem = New ListViewItem(ColArray)
                        ' The tag holds the report kind, filter values 0 to 13, a fixed "N",
                        ' filter 14 and the item code, separated by semicolons with a trailing
                        ' one. prCode still holds the finished item's code, because it is updated
                        ' only after this write.
                        mItm.Tag = "SalesItemWiseStandardMonthly1" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "N" & ";" & ReportFilters(14) & ";" & prCode & ";"


                        MastList.Items.Add(mItm)

                    End If

                    ' On the extra pass the last row has just been written, so the loop ends here
                    ' before any field is read at EOF.
                    If ReportstockRS.EOF Then Exit While
                    ' Only now does the current record's item become the pending one; the next
                    ' change of mastercode1 writes its row.
                    prevItemCode = ReportstockRS.Fields("mastercode1").Value

                    If IsDBNull(ReportstockRS.Fields("mastercode1").Value) = False Then
                        itemCode = ReportstockRS.Fields("mastercode1").Value
                    End If

                    If IsDBNull(ReportstockRS.Fields("mastercode1").Value) = False Then
                        ' prCode is kept for the row tag. A DBNull code leaves the earlier value
                        ' in place.
                        prCode = ReportstockRS.Fields("mastercode1").Value
                    End If

                    ' The name and unit names are overwritten by each record of the item, so the
                    ' row shows those of its last record. A DBNull field keeps the value from an
                    ' earlier record of the same item.
                    If IsDBNull(ReportstockRS.Fields("iname").Value) = False Then
                        prvItm = ReportstockRS.Fields("iname").Value

                    End If

                    If IsDBNull(ReportstockRS.Fields("munit").Value) = False Then
                        pcba = ReportstockRS.Fields("munit").Value

                    End If

                    If IsDBNull(ReportstockRS.Fields("aunit").Value) = False Then
                        pabaa = ReportstockRS.Fields("aunit").Value

                    End If

                    If IsDBNull(ReportstockRS.Fields("sunit").Value) = False Then
                        pasaa = ReportstockRS.Fields("sunit").Value

                    End If

                    ' Quantities are zeroed per record so that a DBNull sum counts as 0 rather
                    ' than as the previous record's figure.
                    saaqty = 0
                    baaqty = 0
                    If IsDBNull(ReportstockRS.Fields("saleqty").Value) = False Then
                        saaqty = ReportstockRS.Fields("saleqty").Value
                    End If

                    If IsDBNull(ReportstockRS.Fields("saleReturnqty").Value) = False Then
                        baaqty = ReportstockRS.Fields("saleReturnqty").Value
                    End If

                    ' totQty adds the sale and return sums as the query returns them; the sign is
                    ' flipped when the total is added to its month.
                    totQty = saaqty + baaqty

                    ' When ReportFilters(14) is "Item Basic Amount", the sale amount is the v45
                    ' sum; any other value takes cog, the v151 sum. Returns use the v151 sum in
                    ' both cases.
                    If ReportFilters(14) = "Item Basic Amount" Then
                        If IsDBNull(ReportstockRS.Fields("itmBasicamt").Value) = False Then
                            saaamt = ReportstockRS.Fields("itmBasicamt").Value
                        End If
                    Else
                        If IsDBNull(ReportstockRS.Fields("cog").Value) = False Then
                            saaamt = ReportstockRS.Fields("cog").Value
                        End If
                    End If


                    If IsDBNull(ReportstockRS.Fields("saleReturnamt").Value) = False Then
                        baaamt = ReportstockRS.Fields("saleReturnamt").Value
                    End If

                    ' The net amount is sale minus return, so a cog of 500 with returns of 120
                    ' adds 380 to the month.
                    netAmt = saaamt - baaamt

                    If IsDBNull(ReportstockRS.Fields("itmBasicamt").Value) = False Then
                        gsaaBasicAmt = ReportstockRS.Fields("itmBasicamt").Value
                    End If

                    If IsDBNull(ReportstockRS.Fields("cog").Value) = False Then
                        gsaaCOGSamt = ReportstockRS.Fields("cog").Value
                    End If

                    ' TranMonth, the first selected column, picks the accumulator, and a value
                    ' outside 1 to 12 adds nothing. The quantity goes in negated: sale and return
                    ' sums of -10 and 2 give a totQty of -8, which adds 8 to the month.
                    If ReportstockRS.Fields(0).Value = 4 Then 'Miti 4=Shrawan(April)
                        April_TQty = April_TQty + (totQty * -1)
                        April_TAMT = April_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 5 Then 'Miti 5=Bhadra(May)
                        Maay_TQty = Maay_TQty + (totQty * -1)
                        Maay_TAMT = Maay_TAMT + netAmt


                    ElseIf ReportstockRS.Fields(0).Value = 6 Then  'Miti 6=Aswin(June)
                        June_TQty = June_TQty + (totQty * -1)
                        June_TAMT = June_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 7 Then 'Miti 7=Kartik(July)
                        July_TQty = July_TQty + (totQty * -1)
                        July_TAMT = July_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 8 Then 'Miti 8=Mansir(August)
                        August_TQty = August_TQty + (totQty * -1)
                        August_TAMT = August_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 9 Then 'Miti 9=Paush(September)
                        September_TQty = September_TQty + (totQty * -1)
                        September_TAMT = September_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 10 Then 'Miti 10=Magh(October)
                        October_TQty = October_TQty + (totQty * -1)
                        October_TAMT = October_TAMT + netAmt


                    ElseIf ReportstockRS.Fields(0).Value = 11 Then 'Miti 11=Falgun(November)
                        November_TQty = November_TQty + (totQty * -1)
                        November_TAMT = November_TAMT + netAmt


                    ElseIf ReportstockRS.Fields(0).Value = 12 Then 'Miti 12=Chaitra(December)
                        December_TQty = December_TQty + (totQty * -1)
                        December_TAMT = December_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 1 Then  'Miti 1=Baishakh(January)
                        January_TQty = January_TQty + (totQty * -1)
                        January_TAMT = January_TAMT + netAmt

                    ElseIf ReportstockRS.Fields(0).Value = 2 Then 'Miti 2=Jestha(Feb)
                        February_TQty = February_TQty + (totQty * -1)
                        February_TAMT = February_TAMT + netAmt


                    ElseIf ReportstockRS.Fields(0).Value = 3 Then 'Miti 3=Asar(March)
                        March_TQty = March_TQty + (totQty * -1)
                        March_TAMT = March_TAMT + netAmt


                    End If

                    ' Moving past the last record sets EOF, which both the While test and the
                    ' row-writing test read on the next pass.
                    ReportstockRS.MoveNext()

                End While

                ' Normal end: drawing resumes with the rows of all items that were read.
                MastList.EndUpdate()

                ' Completion sets the same two globals and hides the bar just as the stop path at
                ' the top does, so other code sees a finished build and a stopped one alike.
                AppGlobals.tmpentercnt = True
                AppGlobals.reportAbort = True
                PrgressBar.Visible = False


                ' This lets pending window messages, such as the repaint after EndUpdate, run
                ' before returning.
                Application.DoEvents()
            End If
        End If
    End Sub
End Class
