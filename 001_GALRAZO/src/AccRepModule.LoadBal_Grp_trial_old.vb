' Builds a grouped trial balance in a ListView, with one row per account group. Each group's net
' balance goes into either the debit or the credit column, and running column totals are written
' back into the footer array. Group rows come from master1. For each group, or for each account
' under it, one of four balance queries is chosen by which special group family the account
' belongs to (115, 108, 122–127, or none), and an account's v12 value is added to its summed tran2
' postings. Two date ranges are built once before the loop: a cumulative one with only an upper
' bound, and one that also starts at the books-from date. Positional ReportFilters entries drive
' all of it, and the report-option flags reportAbort and tmpentercnt plus the ByRef ReportReload
' coordinate reloads and cancellation with the caller.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic


Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 picks date or month mode, 1 holds the month name, 2 the
    ''' as-on date, 3 the group scope, 4 whether zero rows are hidden, and 7 opening or closing
    ''' balance. Throw_Total_Footer slots 1 and 2 receive the debit and credit totals as formatted
    ''' strings.
    ''' </summary>
    Public Sub LoadBal_Grp_trial_old(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label,
                                        ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        Dim List_Entries() As String
        Dim MasterChild As Boolean
        Dim MasterPrevChild As Boolean
        Dim Removal_Child As Boolean
        Dim stocount As Boolean
        Dim strSql As String
        Dim ListItm As Windows.Forms.ListViewItem
        Dim mastrecset As ADODB.Recordset
        Dim secondrecset As ADODB.Recordset
        Dim temprecset As ADODB.Recordset
        Dim SplitMasterChild() As String
        Dim SplitMasterPrevChild() As String
        Dim SplitRemovalChild() As String
        Dim selectcommand As String
        Dim ChildVariables As String
        Dim ChildVariables1 As String
        Dim Subofall As String
        Dim MastListBal As Double
        Dim MastListTotal As Object
        Dim i As Integer

        Dim ChildGrp122 As String
        Dim ChildGrp123 As String
        Dim ChildGrp124 As String
        Dim ChildGrp126 As String
        Dim ChildGrp125 As String
        Dim ChildGrp127 As String
        Dim ChildGrp115 As String
        Dim ChildGrp108 As String

        Dim tmpDate As Date


        ' When refresh is checked and a load has already happened, the method only raises the
        ' finished and abort flags, hides the bar and pumps messages, leaving the list untouched.
        ' Otherwise the ByRef flag is set so the caller sees that a load took place.
        If RefreshReport.Checked And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Trial Balance (Grouped)"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ClearAllHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        mastrecset = New ADODB.Recordset

        ' Column order matters: index 1 is debit and index 2 is credit, matching the List_Entries
        ' slots filled below from the sign of each group total.
        MastList.Columns.Add("Account/Group Detail", Convert.ToInt32(510), Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Debit Balance", Convert.ToInt32(300), Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", Convert.ToInt32(300), Windows.Forms.HorizontalAlignment.Right)
        FormatListView(MastList)
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call SearchListView("ClosingTrialGrpBalance", MastList)

        ' There are five slots, 0 to 4. Only 0 to 3 are reset for each group, and 0 to 2 carry the
        ' name, debit and credit text.
        ReDim List_Entries(4)

        Call ClearAllHeaderFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header2.Text = "All Groups "
        ' In date mode the header shows ReportFilters(2), converted when the company date type
        ' equals DateFormatTag and formatted dd-MM-yyyy otherwise. In month mode it shows the
        ' month name from ReportFilters(1).
        If ReportFilters.Item(0) = "As On Date" Then
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header3.Text = "Report as on Date : " & ConvRomanDateToNepali(CType(ReportFilters.Item(2), Date))
            Else
                Lbl_Header3.Text = "Report as on Date : " & Format(CType(ReportFilters.Item(2), Date), "dd-MM-yyyy")
            End If
        Else
            Lbl_Header3.Text = "Report as of Month : " & ReportFilters.Item(1)
        End If

        If ReportFilters.Item(7) = "Opening Balance" Then
            Lbl_Header5.Text = "Balance To Be Shown  :  Opening Bal."
        Else
            Lbl_Header5.Text = "Balance To Be Shown  :  Closing Bal."
        End If

        ' ChildVariables1 is a SQL fragment appended to every tran2 sum below. It always excludes
        ' the two debtor and creditor voucher types and type 36. The list is left open here and
        ' closed only after the stock voucher types have been added.
        ChildVariables1 = " and Vchtype not in (" & TranType.Cr_Debtors &
                        "," & TranType.Dr_Creditors & ",36 "

        ' With pure-inventory vouchers enabled, each stock voucher type is excluded only when its
        ' matching option is off. Without them, all three stock types are excluded.
        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                ChildVariables1 = ChildVariables1 & "," & TranType.Opening_Stock
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                ChildVariables1 = ChildVariables1 & "," & TranType.Closing_Stock
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                ChildVariables1 = ChildVariables1 & "," & TranType.Stk_Transfer
            End If
        Else
            ChildVariables1 = ChildVariables1 & "," & TranType.Opening_Stock & "," & TranType.Closing_Stock & "," & TranType.Stk_Transfer
        End If


        ChildVariables1 = ChildVariables1 & " ) "

        ' Each call yields one family's codes as a string. The membership loops below split these
        ' strings on commas and compare every element except the last.
        ChildGrp122 = "" & GetChildGroupCodes(122) & ""
        ChildGrp123 = "" & GetChildGroupCodes(123) & ""
        ChildGrp124 = "" & GetChildGroupCodes(124) & ""
        ChildGrp126 = "" & GetChildGroupCodes(126) & ""
        ChildGrp125 = "" & GetChildGroupCodes(125) & ""
        ChildGrp127 = "" & GetChildGroupCodes(127) & ""
        ChildGrp115 = "" & GetChildGroupCodes(115) & ""
        ChildGrp108 = "" & GetChildGroupCodes(108) & ""

        Subofall = ""

        Subofall = Subofall & "" & ChildGrp122 & "" & ChildGrp123 & "" & ChildGrp124 & "" & ChildGrp126 & "" & ChildGrp125 & "" & ChildGrp127 & "" & ChildGrp115 & "" & ChildGrp108 & "-1"


        ChildVariables = ""

        ' ChildVariables gathers the 122–127 families, whose accounts are summed over the bounded
        ' range. The appended -1 is the final element, so the split-based loops never compare it.
        ChildVariables = ChildVariables & "" & ChildGrp122 & "" & ChildGrp123 & "" & ChildGrp124 & "" & ChildGrp126 & "" & ChildGrp125 & "" & ChildGrp127 & "-1"

        ' Primary-only scope lists just top-level groups (parentgrp 0); otherwise every group row
        ' is listed, in both cases ordered by name.
        If ReportFilters(3) = "Only Primary Group" Then
            selectcommand = " select code, name from master1 where mastertype=1 and parentgrp=0 order by name"
        Else
            selectcommand = " select code, name from master1 where mastertype=1  order by name"
        End If

        mastrecset = AppGlobals.QueryExecutor.RunSqlQueryReturn(selectcommand, 1)

        MastListTotal = 0
        ' The counter starts at 1 so the bar reaches 100 on the last group. With 4 groups it shows
        ' 25, 50, 75 and 100.
        ProgressCounter = 1

        temprecset = New ADODB.Recordset
        secondrecset = New ADODB.Recordset

        ' Repainting is suspended for the whole loop. Both the abort exit inside the loop and the
        ' normal end call EndUpdate.
        MastList.BeginUpdate()

        Dim mastrange As String
        Dim masterchildrange As String

        mastrange = ""
        masterchildrange = ""

        ' tmpDate anchors the month search used when the company date type is not DateFormatTag.
        tmpDate = StockValuationReport.ReportOptions.Comp_BooksFrom

        ' mastrange has only an upper bound, so it sums every posting up to the cut-off.
        ' masterchildrange adds a lower bound at the books-from date. Opening balance uses a
        ' strict < so postings on the cut-off date are left out, while closing uses <= to include
        ' them.
        If ReportFilters.Item(0) = "As On Date" Then
            If ReportFilters.Item(7) = "Opening Balance" Then
                mastrange = " and dated < " & SqlFormatter.FormatDateLiteral(CType(ReportFilters.Item(2), Date), 0, False) & " "
            Else
                mastrange = " and dated <= " & SqlFormatter.FormatDateLiteral(CType(ReportFilters.Item(2), Date), 0, False) & " "
            End If

            If ReportFilters.Item(7) = "Opening Balance" Then
                masterchildrange = " and dated >= " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, Date), 0, False) & "  and dated < " & SqlFormatter.FormatDateLiteral(CType(ReportFilters.Item(2), Date), 0, False) & " "
            Else
                masterchildrange = " and dated >= " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, Date), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CType(ReportFilters.Item(2), Date), 0, False) & " "
            End If
        Else
            ' For this date type, month boundaries come from GetMonthFirstDate and
            ' GetMonthLastDate rather than from date arithmetic.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                If ReportFilters.Item(7) = "Opening Balance" Then
                    ' In this date format, the opening upper bound uses <, so the opening balance
                    ' excludes postings on the month's first date.
                    mastrange = " and dated < " & SqlFormatter.FormatDateLiteral(CType(GetMonthFirstDate(ReportFilters.Item(1)), Date), 0, False) & " "
                Else
                    mastrange = " and dated <= " & SqlFormatter.FormatDateLiteral(CType(GetMonthLastDate(ReportFilters.Item(1)), Date), 0, False) & " "
                End If

                If ReportFilters.Item(7) = "Opening Balance" Then
                    masterchildrange = " and dated >= " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, Date), 0, False) & "  and dated < " & SqlFormatter.FormatDateLiteral(CType(GetMonthFirstDate(ReportFilters.Item(1)), Date), 0, False) & " "
                Else
                    masterchildrange = " and dated >= " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, Date), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CType(GetMonthLastDate(ReportFilters.Item(1)), Date), 0, False) & " "
                End If
            Else
                ' Steps through twelve months starting at Comp_BooksFrom and stops at the first
                ' whose name equals ReportFilters(1). Example: books from 1 April with month
                ' "June" gives i = 2, so opening uses dated < 1 June and closing uses dated < 1
                ' July. Bounds keep the day of month of Comp_BooksFrom. If no name matches,
                ' mastrange stays empty and no date filter is applied.
                For i = 0 To 11
                    If ReportFilters.Item(1) = MonthName(Month(DateAdd(DateInterval.Month, i, tmpDate))) Then
                        If ReportFilters.Item(7) = "Opening Balance" Then
                            mastrange = " and dated < " & SqlFormatter.FormatDateLiteral(CType(DateAdd(DateInterval.Month, i, tmpDate), Date), 0, False) & " "
                        Else
                            mastrange = " and dated < " & SqlFormatter.FormatDateLiteral(CType(DateAdd(DateInterval.Month, i + 1, tmpDate), Date), 0, False) & " "
                        End If
                        Exit For
                    End If
                Next
                ' Same search for the bounded range. Its lower bound here is Comp_BooksFrom,
                ' whereas the other modes use Comp_BooksFrom_Roman.
                For i = 0 To 11
                    If ReportFilters.Item(1) = MonthName(Month(DateAdd(DateInterval.Month, i, tmpDate))) Then
                        If ReportFilters.Item(7) = "Opening Balance" Then
                            masterchildrange = " and dated >= " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom, Date), 0, False) & "  and dated < " & SqlFormatter.FormatDateLiteral(CType(DateAdd(DateInterval.Month, i, tmpDate), Date), 0, False) & " "
                        Else
                            masterchildrange = " and dated >= " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom, Date), 0, False) & "  and dated < " & SqlFormatter.FormatDateLiteral(CType(DateAdd(DateInterval.Month, i + 1, tmpDate), Date), 0, False) & " "
                        End If
                        Exit For
                    End If
                Next
            End If
        End If

        While mastrecset.EOF = False
            ' A raised reportAbort stops the load between groups and keeps the rows already added.
            ' This path does not set tmpentercnt.
            If StockValuationReport.ReportOptions.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            PrgressBar.Value = (CInt((ProgressCounter / mastrecset.RecordCount) * 100))

            ProgressCounter = ProgressCounter + 1

            List_Entries(0) = ""
            List_Entries(1) = ""
            List_Entries(2) = ""
            List_Entries(3) = ""

            ' All four classification flags and the total start fresh for every group row.
            MastListTotal = 0
            MasterChild = False
            MasterPrevChild = False
            Removal_Child = False
            stocount = False

            MastListTotal = 0

            ' In primary mode a group's balance covers every account whose parent is the group or
            ' any group below it. Each account is classified by its own parent group, not by the
            ' top-level group.
            If ReportFilters(3) = "Only Primary Group" Then
                ' The -1 closes the IN list after the descendant codes.
                selectcommand = " select code,parentgrp from master1 where mastertype=2 and parentgrp in (" & GetChildGroupCodes(CLng(mastrecset.Fields("code").Value)) & "-1) order by name"

                secondrecset = AppGlobals.QueryExecutor.RunSqlQueryReturn(selectcommand, 1)

                While secondrecset.EOF = False
                    MasterChild = False
                    MasterPrevChild = False
                    Removal_Child = False
                    stocount = False
                    ' Flags are reset per account, so each account of the group takes its own
                    ' query kind. Tests run in a fixed priority: stock (115) first, then 108,
                    ' then 122–127, with the plain cumulative query as the fallback.
                    If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                        ' Stock-family membership is tested first, so an account under 115 never
                        ' reaches the other tests.
                        SplitMasterChild = Split(ChildGrp115, ",")
                        For i = 0 To VB.UBound(SplitMasterChild) - 1
                            ' Under Option Strict Off the string element and the field value are
                            ' compared loosely at run time.
                            If SplitMasterChild(i) = secondrecset.Fields("parentgrp").Value Then
                                stocount = True
                            End If
                        Next i
                    End If

                    If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                        SplitRemovalChild = Split(ChildGrp108, ",")
                        For i = 0 To VB.UBound(SplitRemovalChild) - 1
                            If SplitRemovalChild(i) = secondrecset.Fields("parentgrp").Value Then
                                Removal_Child = True
                            End If
                        Next i
                    End If

                    If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                        ' Example: for "122,130,-1" the split has UBound 2, so the loop compares
                        ' only "122" and "130".
                        SplitMasterPrevChild = Split(ChildVariables, ",")
                        For i = 0 To VB.UBound(SplitMasterPrevChild) - 1
                            If SplitMasterPrevChild(i) = secondrecset.Fields("parentgrp").Value Then
                                MasterPrevChild = True
                            End If
                        Next i
                    End If


                    If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                        MasterChild = True
                    End If
                    ' Exactly one inner select is placed inside the derived table v. Each test
                    ' runs only while all flags are false, and MasterChild is set when none
                    ' matched, so exactly one flag is ever true.
                    strSql = " select * from ("

                    ' Plain accounts use the cumulative range: their v12 plus the sum of v8 for
                    ' trantype 0 postings up to the cut-off, with the excluded voucher types left
                    ' out.
                    If MasterChild = True Then
                        strSql = strSql & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & mastrange & "  and trantype = 0 "
                        strSql = strSql & " " & ChildVariables1 & "  group by  mastercode1 ) as bal"
                        strSql = strSql & " from master1 where mastertype=2 and code in (" & secondrecset.Fields("code").Value & ")"
                    End If

                    ' Accounts of the 122–127 families are summed only from the books-from date
                    ' onward.
                    If MasterPrevChild = True Then
                        strSql = strSql & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & masterchildrange & "  and trantype = 0 "
                        strSql = strSql & " " & ChildVariables1 & "  group by  mastercode1 ) as bal from master1 where mastertype=2 and code in (" & secondrecset.Fields("code").Value & ") "
                    End If

                    ' Accounts under 108 use the same bounded query text as the 122–127 case.
                    If Removal_Child = True Then
                        strSql = strSql & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & masterchildrange & "  and trantype = 0 "
                        strSql = strSql & " " & ChildVariables1 & "  group by  mastercode1 ) as bal from master1 where mastertype=2  and code in (" & secondrecset.Fields("code").Value & ") "
                    End If

                    ' For stock accounts, bal is the most recent ClosingStockValuenew amount dated
                    ' before the books-from date, regardless of the report date. v12 is included
                    ' only when GetSQLformat() equals the books-from date formatted dd-MM-yyyy;
                    ' otherwise 0 is used.
                    If stocount = True Then
                        strSql = strSql & " select "
                        If GetSQLformat() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                            strSql = strSql & "  v12, "
                        Else
                            strSql = strSql & " 0 as v12, "
                        End If
                        strSql = strSql & " (select top 1 amount from ClosingStockValuenew  where "

                        strSql = strSql & "  dated < " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, Date), 0, False) & "   "
                        strSql = strSql & " and mastercode=master1.code  order by dated desc) as bal "
                        strSql = strSql & " from master1 where mastertype=2 and code in (" & secondrecset.Fields("code").Value & ") "
                    End If
                    strSql = strSql & " ) as v "

                    temprecset = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)

                    ' A NULL bal, as when a sum finds no matching postings, counts as 0. The total
                    ' keeps growing across all accounts of the group. Example: v12 = 100 and bal =
                    ' -250 adds -150.
                    MastListBal = 0
                    While temprecset.EOF = False
                        If Not IsDBNull(temprecset.Fields("bal").Value) Then
                            MastListBal = CType(temprecset.Fields("bal").Value, Double)
                        Else
                            MastListBal = 0
                        End If
                        MastListTotal = MastListTotal + temprecset.Fields("v12").Value + MastListBal
                        temprecset.MoveNext()
                    End While
                    secondrecset.MoveNext()
                End While
            ElseIf ReportFilters(3) <> "Only Primary Group" Then
                If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                    SplitMasterChild = Split(ChildGrp115, ",")
                    For i = 0 To VB.UBound(SplitMasterChild) - 1
                        If SplitMasterChild(i) = mastrecset.Fields("code").Value Then
                            stocount = True
                        End If
                    Next i
                End If

                If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                    SplitRemovalChild = Split(ChildGrp108, ",")
                    For i = 0 To VB.UBound(SplitRemovalChild) - 1
                        If SplitRemovalChild(i) = mastrecset.Fields("code").Value Then
                            Removal_Child = True
                        End If
                    Next i
                End If

                If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                    SplitMasterPrevChild = Split(ChildVariables, ",")
                    For i = 0 To VB.UBound(SplitMasterPrevChild) - 1
                        If SplitMasterPrevChild(i) = mastrecset.Fields("code").Value Then
                            MasterPrevChild = True
                        End If
                    Next i
                End If

                If MasterChild = False And MasterPrevChild = False And Removal_Child = False And stocount = False Then
                    MasterChild = True
                End If

                strSql = " select * from ("

                If MasterChild = True Then
                    strSql = strSql & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & mastrange & "  and trantype = 0 "
                    strSql = strSql & " " & ChildVariables1 & "  group by  mastercode1 ) as bal"
                    strSql = strSql & " from master1 where mastertype=2 and parentgrp in (" & mastrecset.Fields("code").Value & ")"
                End If

                If MasterPrevChild = True Then
                    strSql = strSql & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & masterchildrange & "  and trantype = 0 "
                    strSql = strSql & " " & ChildVariables1 & "  group by  mastercode1 ) as bal from master1 where mastertype=2 and parentgrp in (" & mastrecset.Fields("code").Value & ")"
                End If

                If Removal_Child = True Then
                    strSql = strSql & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & masterchildrange & "  and trantype = 0 "
                    strSql = strSql & " " & ChildVariables1 & "  group by  mastercode1 ) as bal from master1 where mastertype=2  and parentgrp in (" & mastrecset.Fields("code").Value & ") "
                End If

                If stocount = True Then
                    strSql = strSql & " select "
                    If GetSQLformat() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                        strSql = strSql & "  v12, "
                    Else
                        strSql = strSql & " 0 as v12, "
                    End If

                    strSql = strSql & " (select top 1 amount from ClosingStockValuenew  where "

                    strSql = strSql & "  dated < " & SqlFormatter.FormatDateLiteral(CType(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, Date), 0, False) & "   "
                    strSql = strSql & " and mastercode=master1.code  order by dated desc) as bal "
                    strSql = strSql & " from master1 where mastertype=2 and parentgrp in (" & mastrecset.Fields("code").Value & " ) "
                End If
                strSql = strSql & " ) as v "

                temprecset = AppGlobals.QueryExecutor.RunSqlQueryReturn(strSql, 1)

                MastListBal = 0
                ' The total is reset so it holds only the rows returned by this one query.
                MastListTotal = 0

                While temprecset.EOF = False
                    If Not IsDBNull(temprecset.Fields("bal").Value) Then
                        MastListBal = CType(temprecset.Fields("bal").Value, Double)
                    Else
                        MastListBal = 0
                    End If
                    MastListTotal = MastListTotal + temprecset.Fields("v12").Value + CDbl(MastListBal)

                    temprecset.MoveNext()
                End While

            End If

            ' "N" hides groups whose total is exactly zero. In the other branch, zero totals are
            ' shown with "--" in both columns.
            If ReportFilters.Item(4) = "N" Then
                If Not MastListTotal = 0 Then
                    List_Entries(0) = mastrecset.Fields("name").Value
                    ' Negative totals go to the debit column as positive amounts, and positive
                    ' totals go to credit. Example: -1500 shows 1500 as the debit and adds 1500 to
                    ' footer slot 1. Footer sums are formatted with 2 decimals, while row amounts
                    ' use CurrencyDecimalPlace.
                    If MastListTotal < 0 Then
                        List_Entries(1) = NumberToWords.FormatAmount(CDbl(MastListTotal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ' A blank footer slot is seeded with 0 so the CDbl conversion on the next
                        ' line has a number to read.
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(MastListTotal * (-1)), 2)
                    Else
                        If MastListTotal > 0 Then
                            List_Entries(2) = NumberToWords.FormatAmount(CDbl(MastListTotal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(MastListTotal), 2)
                        Else
                            List_Entries(1) = "--"
                            List_Entries(2) = "--"
                        End If
                    End If

                    ' AddToMastList receives the entries along with the group code. A ListViewItem
                    ' built from the same entries is then also added directly to the list.
                    Call AddToMastList(MastList, List_Entries, 0, 1, 1, 1, CLng(mastrecset.Fields("code").Value))

                    ListItm = New Windows.Forms.ListViewItem(CType(List_Entries, String()))
                    ' The tag is "GrpCloseGrpBal;", then the group name and ReportFilters 0 to 7,
                    ' each followed by a semicolon. This lets the row carry the exact filter set
                    ' that produced it.
                    ListItm.Tag = "GrpCloseGrpBal;" & mastrecset.Fields("name").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                    MastList.Items.Add(ListItm)
                End If
            Else
                ' This branch matches the one above, except every group gets a row, including
                ' those whose total is zero.
                List_Entries(0) = mastrecset.Fields("name").Value
                If MastListTotal < 0 Then
                    List_Entries(1) = NumberToWords.FormatAmount(CDbl(MastListTotal * (-1)), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                    Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(MastListTotal * (-1)), 2)
                Else
                    If MastListTotal > 0 Then
                        List_Entries(2) = NumberToWords.FormatAmount(CDbl(MastListTotal), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(MastListTotal), 2)
                    Else
                        List_Entries(1) = "--"
                        List_Entries(2) = "--"
                    End If
                End If

                Call AddToMastList(MastList, List_Entries, 0, 1, 1, 1, CLng(mastrecset.Fields("code").Value))

                ListItm = New Windows.Forms.ListViewItem(CType(List_Entries, String()))
                ListItm.Tag = "GrpCloseGrpBal;" & mastrecset.Fields("name").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                MastList.Items.Add(ListItm)
            End If

            ' Advancing here is the only way the group loop moves on, and it happens whether or
            ' not a row was added.
            mastrecset.MoveNext()
        End While

        ' Repainting resumes once every group has been processed.
        MastList.EndUpdate()

        ' On normal completion both flags are raised, the same as on the early-exit path, and
        ' DoEvents lets the form repaint with the bar hidden.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
