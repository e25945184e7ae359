' Builds a grouped trial balance in a ListView: one row per account group, with opening, debit,
' credit and closing amounts, and running column totals written back into Throw_Total_Footer. It
' first checks the RefreshReport/ReportReload pair to decide whether to run at all. It then sets
' up the columns and header labels, and builds a voucher-type exclusion clause and three date
' clauses from ReportFilters. For each group read from master1, it sorts the ledgers (or the group
' itself) into one of four kinds using the sub-group code lists, runs a matching query over
' master1, tran2 and ClosingStockValuenew, and adds up the returned rows. The progress bar, the
' abort and finish flags in ReportOptions, and the footer array are shared with the caller for the
' whole run.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Runtime.InteropServices
Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 picks Date-Wise or month mode, 1 and 3 hold the from
    ''' and to month names, 2 and 4 the from and to dates, 5 the group scope text shown in
    ''' Lbl_Header4, and 6 is "Y" to list groups whose amounts are all zero. Throw_Total_Footer
    ''' needs at least five slots, because slots 1 to 4 are read and rewritten as text totals.
    ''' </summary>
    Public Sub LoadDetailed_Grp_trial_old(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)


        ' When RefreshReport is checked and a load has already run, the call only sets the finish
        ' flags and returns. Otherwise ReportReload is set, so the next call with the box checked
        ' takes this exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Trial Balance (Grouped Detailed)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call Refresh_all_Btn_in_Report(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim RSt As New ADODB.Recordset
        Dim RSt1 As ADODB.Recordset
        Dim RSt2 As ADODB.Recordset
        MastList.Columns.Add("Account/Group Detail", 310, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Balance", 200, HorizontalAlignment.Right)
        Call AddCodeColumn(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call CreateReportMenuHeader("ClosingTrialDetailed", MastList)
        Dim lst() As String
        ' lst holds the five visible cells of one row, indexes 0 to 4, in the order of the five
        ' columns added above.
        ReDim lst(4)
        ' Painting stays suspended until EndUpdate. That call is made on both the abort path and
        ' the normal end, so any new early exit after this line must call it too.
        MastList.BeginUpdate()
        'grouped - write for date wise and month wise
        If ReportFilters.Item(0) = "Date-Wise" Then
            ' In Date-Wise mode the header shows the two dates, passed through FormatReportDate
            ' when the company date type equals DateFormatTag and as fixed dd-MM-yyyy otherwise.
            ' Month mode shows the two month names as given.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & FormatReportDate(CDate(ReportFilters.Item(2))) & " To : " & FormatReportDate(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
        Else
            Lbl_Header5.Text = "Month From : " & ReportFilters.Item(1) & " To : " & ReportFilters.Item(3)
        End If

        Dim vchfilter As String
        Dim sqlTable1 As String
        Dim n() As String


        ' The clause always excludes voucher types 27, 26 and 36. With pure-inventory accounting
        ' on, 11, 4 and 5 are each added only when their Enable flag is False; with it off, all
        ' three are added. Example: setting on and only EnablePureInvMatIssue False gives " and
        ' Vchtype not in (27,26,36 ,11 ) ".
        vchfilter = " and Vchtype not in (" & 27 & "," & 26 & ",36 "
        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then vchfilter = vchfilter & "," & 11
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then vchfilter = vchfilter & "," & 4
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then vchfilter = vchfilter & "," & 5
        Else
            vchfilter = vchfilter & "," & 11 & "," & 4 & "," & 5
        End If
        vchfilter = vchfilter & " ) "
        Dim A1Grp1, B1Grp1, A2Grp1, B2Grp1 As String
        Dim A1Grp2, B1Grp2 As String
        Dim PLSQLTable As String
        Dim RSTB1B2SQLTable3 As String
        Dim RSTB1B2SQLTable5 As String
        ' Each code list is pasted straight into IN clauses with "-1" written right after it, and
        ' is also split on commas below. The code therefore relies on each list ending in a comma.
        A1Grp1 = "" & GetSubGroupCodes(122) & ""
        B1Grp1 = "" & GetSubGroupCodes(123) & ""
        A2Grp1 = "" & GetSubGroupCodes(124) & ""
        B2Grp1 = "" & GetSubGroupCodes(126) & ""
        A1Grp2 = "" & GetSubGroupCodes(125) & ""
        B1Grp2 = "" & GetSubGroupCodes(127) & ""
        PLSQLTable = "" & GetSubGroupCodes(115) & ""
        RSTB1B2SQLTable3 = "" & GetSubGroupCodes(108) & ""

        RSTB1B2SQLTable5 = ""
        ' The six lists for 122 to 127 are joined into one level-2 set and closed with -1. The set
        ' thus ends in a real value rather than a trailing comma.
        RSTB1B2SQLTable5 = RSTB1B2SQLTable5 & "" & A1Grp1 & "" & B1Grp1 & "" & A2Grp1 & "" & B2Grp1 & "" & A1Grp2 & "" & B1Grp2 & "-1"
        Lbl_Header4.Text = ReportFilters.Item(5)
        ' Only Primary Group lists top-level groups (parentgrp=0), and each row later sums every
        ' ledger under all of that group's sub-groups. Any other scope lists every group, and each
        ' row sums only the ledgers whose parentgrp is that group.
        If ReportFilters.Item(5) = "Only Primary Group" Then
            sqlTable1 = " select code, name from master1 where mastertype=1 and parentgrp=0 order by name"
        Else
            sqlTable1 = " select code, name from master1 where mastertype=1  order by name"
        End If


        ' RSt drives the main loop, one pass per group in name order. Its code and name fields
        ' feed the ledger queries, the first cell and the row Tag.
        RSt = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlTable1, 1)
        Dim Balance_Forward_DB As Object = 0
        Dim Debit_Side As Object = 0
        Dim Credit_Side As Object = 0
        Dim Total_Bal As Object = 0
        Dim bal_forWard As Double
        Dim Debit_Amt As Double
        Dim Credit_Amt As Double
        ' ProgressCounter starts at 1, so the bar reaches 100 on the last group rather than one
        ' row later.
        ProgressCounter = 1

        RSt1 = New ADODB.Recordset
        RSt2 = New ADODB.Recordset
        Dim sqlTable As String
        Dim dDate As Date
        Dim from_date As String = ""
        Dim between_date As String = ""
        Dim to_date As String = ""
        ' dDate is the books-from date, used below as the anchor for matching month names.
        dDate = ReportOptions.Comp_BooksFrom
        If ReportFilters.Item(0) = "Date-Wise" Then
            ' from_date is everything before the start date and bounds the opening of level-1
            ' ledgers. between_date runs from the books-from date, included, to before the start
            ' date. to_date is the reporting range, with both ends included.
            from_date = " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " "
            between_date = " and dated >= " & " " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " "
            to_date = " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & "  "
        Else
            ' In month mode with this date type, the lower bound is one day after the date
            ' ToMonthStartDate returns for the from-month. The upper bound is ToMonthEndDate of
            ' the to-month, included. from_date and between_date both stop at that lower bound.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                from_date = " and dated < " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, 1, ToMonthStartDate(ReportFilters.Item(1))), 0, False) & " "
                between_date = " and dated >= " & " " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, 1, ToMonthStartDate(ReportFilters.Item(1))), 0, False) & " "
                to_date = " and dated >= " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, 1, ToMonthStartDate(ReportFilters.Item(1))), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(ToMonthEndDate(ReportFilters.Item(3)), 0, False) & "  "
            Else

            ' Tries the twelve months starting at the books-from month and takes the first whose
            ' full MonthName equals ReportFilters(1). The date i months after Comp_BooksFrom
            ' becomes the start boundary. Example: books from 1 April and "June" gives i = 2, so
            ' from_date is dated < 1 June and to_date starts at 1 June.
            For i As Integer = 0 To 11
                If ReportFilters.Item(1) = MonthName(Month(DateAdd(DateInterval.Month, i, dDate)), False) Then
                    from_date = " and dated < " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Month, i, dDate), 0, False) & " "
                    between_date = " and dated >= " & " " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Month, i, dDate), 0, False) & " "
                    to_date = " and dated >= " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Month, i, dDate), 0, False) & "  "
                    Exit For
                End If
            Next

            ' The end month is found the same way, and the bound is the start of the month after
            ' it, excluded. Example: "August" with books from 1 April gives i = 4, so dated < 1
            ' September. If no name matches, to_date keeps only its lower bound.
            For i As Integer = 0 To 11
                If ReportFilters.Item(3) = MonthName(Month(DateAdd(DateInterval.Month, i, dDate)), False) Then
                    to_date = to_date & " and dated < " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Month, i + 1, dDate), 0, False) & "  "
                    Exit For
                End If
            Next
            End If
        End If
        'MAIN 1
        While RSt.EOF <> True
            ' The loop stops at the first group after reportAbort becomes True, and this method
            ' never sets it back to False. It must therefore be False on entry, or no rows are
            ' added.
            If ReportOptions.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Example: with 4 groups the bar shows 25, 50, 75 and 100 as rows 1 to 4 are
            ' processed.
            PrgressBar.Value = (ProgressCounter / RSt.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            ' lst(4) is not cleared here because both display branches always assign it before the
            ' row is used.
            lst(0) = ""
            lst(1) = ""
            lst(2) = ""
            lst(3) = ""
            Balance_Forward_DB = 0
            Debit_Side = 0
            Credit_Side = 0
            Total_Bal = 0

            Dim GrpLevel1 As Boolean = False
            Dim GrpLevel2 As Boolean = False
            Dim GrpLevel3 As Boolean = False
            Dim BSPL As Boolean = False

            Balance_Forward_DB = 0
            Debit_Side = 0
            Credit_Side = 0
            Total_Bal = 0

            If ReportFilters.Item(5) = "Only Primary Group" Then
                ' Selects the ledgers (mastertype=2) whose parent is any sub-group of this primary
                ' group. The -1 closes the comma-ended code list, so the IN list is valid even
                ' when the list is otherwise empty.
                sqlTable1 = " select code,parentgrp from master1 where mastertype=2 and parentgrp in (" & GetSubGroupCodes(RSt.Fields("code").Value) & "-1) order by name"
                RSt2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlTable1, 1)
                Balance_Forward_DB = 0
                Debit_Side = 0
                Credit_Side = 0
                Total_Bal = 0
                Do While RSt2.EOF <> True

                    ' Each ledger is classified again from its own parent group. The closing-stock
                    ' list is checked first, then the level-3 list, then the combined level-2
                    ' list, and anything left unmatched is level 1. Exactly one flag ends up True,
                    ' so exactly one query block below is used.
                    GrpLevel1 = False
                    GrpLevel2 = False
                    GrpLevel3 = False
                    BSPL = False

                    If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then
                        n = Split(PLSQLTable, ",", , vbBinaryCompare)
                        ' Looping only to UBound(n) - 1 skips the piece after the last comma. For
                        ' RSTB1B2SQLTable5 that piece is the -1 sentinel, so -1 is never matched
                        ' as a parent code.
                        For i As Integer = 0 To UBound(n) - 1
                            If n(i) = RSt2.Fields("parentgrp").Value Then BSPL = True
                        Next
                    End If

                    If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then
                        n = Split(RSTB1B2SQLTable3, ",", , vbBinaryCompare)
                        For i As Integer = 0 To UBound(n) - 1
                            If n(i) = RSt2.Fields("parentgrp").Value Then GrpLevel3 = True
                        Next
                    End If
                    If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then
                        n = Split(RSTB1B2SQLTable5, ",", , vbBinaryCompare)
                        For i As Integer = 0 To UBound(n) - 1
                            If n(i) = RSt2.Fields("parentgrp").Value Then GrpLevel2 = True
                        Next
                    End If

                    If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then GrpLevel1 = True
                    ' The inner select comes from the one block whose flag is set, and the outer
                    ' "select * from (...) as v" wraps it. Every block returns the same four
                    ' columns: v12, bal, debit and credit.
                    sqlTable = " select * from ("

                    If GrpLevel1 = True Then
                        sqlTable = sqlTable & " select v12"
                        ' Level 1 takes its opening from every tran2 row dated before the start,
                        ' with no lower bound, plus v12. Each correlated sum yields NULL when no
                        ' row matches, and the IsDBNull checks below turn that into zero.
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & from_date & "   and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as bal"
                        ' Debit sums only negative v8 and credit only positive v8 within to_date.
                        ' Debit totals are therefore negative and are negated when shown.
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & to_date & "   and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as debit"
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & to_date & "   and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as credit"
                        sqlTable = sqlTable & " from master1 where mastertype=2 and code in (" & RSt2.Fields("code").Value & ")"
                    End If ' Level3 1

                    If GrpLevel2 = True Then
                        sqlTable = sqlTable & " select v12"
                        ' Level-2 and level-3 ledgers take their opening only from rows dated
                        ' from the books-from date on, added to v12.
                        sqlTable = sqlTable & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & between_date & "   and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as bal "
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & to_date & " and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as debit"
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & to_date & " and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as credit"
                        sqlTable = sqlTable & " from master1 where mastertype=2 and code in (" & RSt2.Fields("code").Value & ")"
                    End If ' Level3 2

                    If GrpLevel3 = True Then
                        sqlTable = sqlTable & " select v12"
                        sqlTable = sqlTable & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & between_date & " " & " and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as bal "
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & to_date & " " & " and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as debit"
                        sqlTable = sqlTable & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & to_date & " " & " and trantype = 0 "
                        sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as credit"
                        sqlTable = sqlTable & " from master1 where mastertype=2  and code in (" & RSt2.Fields("code").Value & ")"
                    End If ' Level3 3

                    ' Closing-stock ledgers ignore tran2: v12, debit and credit are fixed at zero.
                    ' The opening is the latest ClosingStockValuenew amount dated before the
                    ' books-from date, or NULL when there is none.
                    If BSPL = True Then
                        sqlTable = sqlTable & " select "
                        sqlTable = sqlTable & " 0 as v12, "
                        sqlTable = sqlTable & " (select top 1 amount from ClosingStockValuenew  where "
                        sqlTable = sqlTable & "  dated < " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                        sqlTable = sqlTable & " and mastercode=master1.code  order by dated desc) as bal "
                        sqlTable = sqlTable & " ,0 as debit"
                        sqlTable = sqlTable & " ,0 as credit"
                        sqlTable = sqlTable & " from master1 where mastertype=2 and code in (" & RSt2.Fields("code").Value & ")"
                    End If
                    sqlTable = sqlTable & " ) as v "

                    ' The query picks a single ledger by code, so this loop normally adds one row
                    ' to the group totals.
                    RSt1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlTable, 1)
                    Debit_Amt = 0
                    Credit_Amt = 0
                    bal_forWard = 0

                    While RSt1.EOF <> True

                        bal_forWard = 0
                        Debit_Amt = 0
                        Credit_Amt = 0
                        ' The ledger's opening is v12 plus bal, each passed through FormatAmount
                        ' with the currency decimal places. Example: v12 500 and bal -120 give 380
                        ' added to Balance_Forward_DB.
                        bal_forWard = NumberToWords.FormatAmount(RSt1.Fields("v12").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Not IsDBNull(RSt1.Fields("bal").Value) Then
                            bal_forWard = bal_forWard + NumberToWords.FormatAmount(RSt1.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If Not IsDBNull(RSt1.Fields("debit").Value) Then
                            Debit_Amt = NumberToWords.FormatAmount(RSt1.Fields("debit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If Not IsDBNull(RSt1.Fields("credit").Value) Then
                            Credit_Amt = NumberToWords.FormatAmount(RSt1.Fields("credit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        Balance_Forward_DB = Balance_Forward_DB + bal_forWard
                        Debit_Side = Debit_Side + Debit_Amt
                        Credit_Side = Credit_Side + Credit_Amt

                        RSt1.MoveNext()
                    End While
                    RSt2.MoveNext()

                Loop
                ' The closing is computed once after all ledgers: opening plus the negative debit
                ' sum plus the positive credit sum. Example: opening 1000, debits -300 and credits
                ' 200 give 900, and the debit column shows 300.
                Total_Bal = Balance_Forward_DB + Debit_Side + Credit_Side
            Else  ' LEVEL 2 only


                ' Here the group itself is classified, not each ledger, so every ledger directly
                ' under it follows the same date rule and stock rule.
                GrpLevel1 = False
                GrpLevel2 = False
                GrpLevel3 = False
                BSPL = False

                If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then
                    n = Split(PLSQLTable, ",", , vbBinaryCompare)
                    For i As Integer = 0 To UBound(n) - 1
                        If n(i) = RSt.Fields("code").Value Then BSPL = True
                    Next
                End If

                If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then
                    n = Split(RSTB1B2SQLTable3, ",", , vbBinaryCompare)
                    For i As Integer = 0 To UBound(n) - 1
                        If n(i) = RSt.Fields("code").Value Then GrpLevel3 = True
                    Next
                End If
                If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then
                    n = Split(RSTB1B2SQLTable5, ",", , vbBinaryCompare)
                    For i As Integer = 0 To UBound(n) - 1
                        If n(i) = RSt.Fields("code").Value Then GrpLevel2 = True
                    Next
                End If

                If GrpLevel3 = False And GrpLevel2 = False And GrpLevel1 = False And BSPL = False Then GrpLevel1 = True
                sqlTable = " select * from ("

                ' Every query in this branch selects all ledgers whose parentgrp is this group, so
                ' RSt1 may return many rows, or none.
                If GrpLevel1 = True Then
                    sqlTable = sqlTable & " select v12"
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & from_date & "  and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as bal"
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & to_date & "  and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as debit"
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & to_date & "  and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as credit"
                    sqlTable = sqlTable & " from master1 where mastertype=2 and parentgrp in (" & RSt.Fields("code").Value & ")"
                End If ' Level3 1

                If GrpLevel2 = True Then
                    sqlTable = sqlTable & " select v12"
                    sqlTable = sqlTable & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & between_date & " " & " and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as bal "
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & to_date & " " & " and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as debit"
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & to_date & " " & " and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as credit"
                    sqlTable = sqlTable & " from master1 where mastertype=2 and parentgrp in (" & RSt.Fields("code").Value & ")"
                End If ' Level3 2

                If GrpLevel3 = True Then
                    sqlTable = sqlTable & " select v12"
                    sqlTable = sqlTable & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & between_date & " " & " and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as bal "
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where v8<0 and tran2.mastercode1=master1.code " & to_date & " " & " and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as debit"
                    sqlTable = sqlTable & " , (select sum(v8) from tran2  where  v8>0 and tran2.mastercode1=master1.code " & to_date & " " & " and trantype = 0 "
                    sqlTable = sqlTable & " " & vchfilter & "  group by  mastercode1 ) as credit"
                    sqlTable = sqlTable & " from master1 where mastertype=2  and parentgrp in (" & RSt.Fields("code").Value & ") "
                End If ' Level3 3

                ' Unlike the primary-group path, v12 is kept when the report's from-date text
                ' equals the books-from date in dd-MM-yyyy form. Otherwise v12 is zeroed, and only
                ' the stored closing-stock amount counts as opening.
                If BSPL = True Then

                    sqlTable = sqlTable & " select "
                    If GetReportFromDateText() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                        sqlTable = sqlTable & "  v12, "
                    Else
                        sqlTable = sqlTable & " 0 as v12, "
                    End If
                    sqlTable = sqlTable & " (select top 1 amount from ClosingStockValuenew  where "
                    sqlTable = sqlTable & "  dated < " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                    sqlTable = sqlTable & " and mastercode=master1.code  order by dated desc) as bal "
                    sqlTable = sqlTable & " ,0 as debit"
                    sqlTable = sqlTable & " ,0 as credit"
                    sqlTable = sqlTable & " from master1 where mastertype=2 and parentgrp in (" & RSt.Fields("code").Value & " ) "
                End If
                sqlTable = sqlTable & " ) as v "

                RSt1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlTable, 1)
                Dim D As Double
                Dim CR As Double
                D = 0
                CR = 0
                bal_forWard = 0

                ' All four totals are reset before summing, so a group with no ledgers ends at
                ' zero on every column.
                Balance_Forward_DB = 0
                Debit_Side = 0
                Credit_Side = 0
                Total_Bal = 0


                ' Debit and credit are added as returned, without FormatAmount, and Total_Bal is
                ' built row by row. It still equals opening plus debit plus credit, the same
                ' result as the primary-group path.
                While RSt1.EOF <> True

                    If Not IsDBNull(RSt1.Fields("bal").Value) Then bal_forWard = NumberToWords.FormatAmount(RSt1.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) Else bal_forWard = 0

                    If Not IsDBNull(RSt1.Fields("debit").Value) Then D = RSt1.Fields("debit").Value Else D = 0

                    If Not IsDBNull(RSt1.Fields("credit").Value) Then CR = RSt1.Fields("credit").Value Else CR = 0

                    Balance_Forward_DB = Balance_Forward_DB + RSt1.Fields("v12").Value + (bal_forWard) 'balance feed frm another query

                    Debit_Side = Debit_Side + D
                    Credit_Side = Credit_Side + CR
                    Total_Bal = Total_Bal + RSt1.Fields("v12").Value + (D) + CR + bal_forWard

                    RSt1.MoveNext()
                End While

            End If

            ' With filter 6 set to "Y", every group gets a row even when all amounts are zero.
            If ReportFilters.Item(6) = "Y" Then
                lst(0) = RSt.Fields("name").Value

                ' A zero amount shows "--" and is not added to the footer total for that column.
                If Balance_Forward_DB <> 0 Then
                    lst(1) = CStr(FCur(CDbl(Balance_Forward_DB), Label11))
                    ' Footer slots hold text. A blank slot is set to 0 first so that CDbl can read
                    ' it, and each running total is rounded to two places through FormatAmount.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(Balance_Forward_DB), 2)
                Else
                    lst(1) = "--"
                End If
                If Debit_Side <> 0 Then
                    ' Debit_Side holds a sum of negative v8 values, so it is multiplied by -1 for
                    ' the cell and for the footer. Example: -300 is shown and totalled as 300.
                    lst(2) = NumberToWords.FormatAmount(CDbl(Debit_Side * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(Debit_Side * -1), 2)
                Else
                    lst(2) = "--"
                End If
                If Credit_Side <> 0 Then
                    lst(3) = NumberToWords.FormatAmount(CDbl(Credit_Side), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(Credit_Side), 2)
                Else
                    lst(3) = "--"
                End If

                If Total_Bal <> 0 Then
                    ' Opening and closing are formatted by FCur with Label11, while debit and
                    ' credit use FormatAmount with the currency decimal places.
                    lst(4) = CStr(FCur(CDbl(Total_Bal), Label11))
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Total_Bal), 2)
                Else
                    lst(4) = "--"
                End If

                Call DisplayInGrid(MastList, lst, 0, 1, 1, 1, RSt.Fields("code").Value)
                Dim objItmX As ListViewItem = New ListViewItem(lst)

                ' The Tag joins a fixed prefix, the group name and every filter value, each
                ' followed by ";". Example: group Cash with filters Date-Wise and April gives
                ' "GroupDetailGrpTrial;Cash;Date-Wise;April;".
                objItmX.Tag = "GroupDetailGrpTrial;" & RSt.Fields("name").Value & ";"
                For i As Integer = 0 To ReportFilters.Count - 1
                    objItmX.Tag = objItmX.Tag & ReportFilters(i) & ";"
                Next

                MastList.Items.Add(objItmX)


            Else
                ' Closing is not tested because in both paths it is the sum of the other three
                ' amounts. It can only be nonzero when one of them is nonzero.
                If Balance_Forward_DB <> 0 Or Debit_Side <> 0 Or Credit_Side <> 0 Then
                    lst(0) = RSt.Fields("name").Value

                    If Balance_Forward_DB <> 0 Then
                        lst(1) = CStr(FCur(CDbl(Balance_Forward_DB), Label11))
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(Balance_Forward_DB), 2)
                    Else
                        lst(1) = "--"
                    End If
                    If Debit_Side <> 0 Then
                        lst(2) = NumberToWords.FormatAmount(CDbl(Debit_Side * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(Debit_Side * -1), 2)
                    Else
                        lst(2) = "--"
                    End If
                    If Credit_Side <> 0 Then
                        lst(3) = NumberToWords.FormatAmount(CDbl(Credit_Side), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(Credit_Side), 2)
                    Else
                        lst(3) = "--"
                    End If

                    If Total_Bal <> 0 Then
                        lst(4) = CStr(FCur(CDbl(Total_Bal), Label11))
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(Total_Bal), 2)
                    Else
                        lst(4) = "--"
                    End If

                    Call DisplayInGrid(MastList, lst, 0, 1, 1, 1, RSt.Fields("code").Value)

                    Dim objItmX As ListViewItem = New ListViewItem(lst)

                    objItmX.Tag = "GroupDetailGrpTrial;" & RSt.Fields("name").Value & ";"
                    For i As Integer = 0 To ReportFilters.Count - 1
                        objItmX.Tag = objItmX.Tag & ReportFilters(i) & ";"
                    Next

                    MastList.Items.Add(objItmX)


                End If
            End If
            ' Moves to the next group. Without this call the loop would repeat the same group
            ' until an abort.
            RSt.MoveNext()
        End While

        ' A normal finish sets the same two ReportOptions flags as the reload exit at the top.
        ' reportAbort is left True, so it must be cleared before this method runs again.
        MastList.EndUpdate()
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
