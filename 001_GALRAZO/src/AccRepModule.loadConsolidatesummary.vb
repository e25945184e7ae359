' Builds an account-wise consolidated summary into a ListView, one row per account of master type
' 2, with opening balance, debit, credit and closing balance for the report's date range. The
' caller passes its options as a positional ArrayList (index 0 scope, 1 and 2 names, 3 and 4
' from/to dates, 6 movement filter, 7 group column, 8 zero-closing rows). The method fills the
' header labels, columns, rows and footer totals in place. Per-account figures come from
' GetOpeningAndPrintAmount as one semicolon string. ReportState carries the abort flag, which is
' checked on every record, and ReportReload decides whether a call builds the report or only stops
' it.
Imports System.Data.SqlClient
Imports ADODB
Imports System.Management
Partial Public Class AccRepModule

    Sub loadConsolidatesummary(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and the report has already loaded once, this branch only
        ' raises the abort flags and hides the progress bar, with DoEvents letting the UI process
        ' that; nothing is rebuilt.
        If RefreshReport.Checked And ReportReload Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport checked takes the
            ' abort branch above.
            ReportReload = True
            ''During first load
            LableHading.Text = "Consolidate Summary (Account Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            InitilizeHeadersLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim Seleccttrandate1, Seleccttrandate As String
            Seleccttrandate1 = ""
            If ReportState.ReportBranchName <> "ALL" Then
                If ReportState.ReportBranchGroup = "ONE" Then
                    Seleccttrandate1 = Seleccttrandate1 & " and seriescode in (" & SingleQuote(ReportState.ReportBranchName, False) & " ) "
                ElseIf ReportState.ReportBranchGroup = "GROUP" Then
                    Seleccttrandate1 = Seleccttrandate1 & " and seriescode in (" & SingleQuote(ReportState.ReportBranchName, True) & " ) "
                End If
            End If
            ' Column order fixes the row and footer indexes used below: Account 0, then Opening,
            ' Debit, Credit and Closing at 1 to 4, shifted up by one when Account Group takes slot
            ' 1.
            MastList.Columns.Add("Account", 250, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Account Group", 140, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Opening Bal.", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal.", 180, HorizontalAlignment.Right)
            UserDefinedColumns("Consolidatesummary", MastList)
            ' SELECTED matches no branch here, so this method sets no scope text for it.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Accounts"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If
            ' The dates in ReportFilters(3) and (4) are shown through DateFormat when the company
            ' date type matches DateFormatTag, otherwise through CDate with dd-MM-yyyy.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "From : " & DateFormat((ReportFilters(3))) & " To : " & DateFormat((ReportFilters(4)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Dim ParentIndx As Integer
            Dim EntDDate As Date
            Dim Datedec, AccountGroup As String
            Dim PrintAmt, PrintAmount, CashAmount, TtlCreditTotal, TtlDebitTotal, CreditAmount, DebitAmount As Double
            ParentIndx = 0
            Dim RSAName(20) As String
            Dim tmpSelcttrandate As String
            ' Selects accounts with their parent group's name from a correlated subquery, ordered
            ' by name; the scope filter below narrows the set, with values concatenated straight
            ' into the SQL text.
            tmpSelcttrandate = " select name as  PName,parentgrp,(select name from master1 where code =  m1.parentgrp) as GrpName,code   "
            tmpSelcttrandate = tmpSelcttrandate & " from master1 as m1 where mastertype=2 "
            If ReportFilters(0) = "ONE" Then
                tmpSelcttrandate = tmpSelcttrandate & " and code=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0) & "  "
            ElseIf ReportFilters(0) = "GROUP" Then
                AccountGroup = MultiSelectedAccountGroup(CStr(ReportFilters(1)), False)
                ' -1 is appended directly after the list from MultiSelectedAccountGroup, so that
                ' list must end in a separator for the IN clause to parse.
                tmpSelcttrandate = tmpSelcttrandate & " and parentgrp in (" & AccountGroup & "-1)"
            ElseIf ReportFilters(0) = "SELECTED" Then
                tmpSelcttrandate = tmpSelcttrandate & " and code in (" & ReportState.TempSelectedAccount & ")"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                tmpSelcttrandate = tmpSelcttrandate & " and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ")"
            End If
            tmpSelcttrandate = tmpSelcttrandate & "    order by name"
            Dim RecSAccs As New Recordset
            RecSAccs = AppGlobals.QueryExecutor.RunSqlQueryReturn(tmpSelcttrandate, 1)
            ProgressCounter = 1
            CreditAmount = 0.0
            DebitAmount = 0.0
            TtlCreditTotal = 0.0
            PrintAmount = 0.0
            TtlDebitTotal = 0.0
            PrintAmt = 0.0
            CashAmount = 0.0
            Dim rsaArr(4) As String
            ' BeginUpdate holds repainting while rows are added; both exit paths below call
            ' EndUpdate so the list is not left frozen.
            MastList.BeginUpdate()
            While Not RecSAccs.EOF
                ' Checked once per record, so an abort raised by the refresh branch stops at the
                ' next account and keeps the rows already added.
                If ReportState.reportAbort Then
                    MastList.EndUpdate()
                    Exit Sub
                End If
                ' The counter starts at 1, so with 4 accounts the bar reads 25, 50, 75, 100; an
                ' empty recordset never enters the loop.
                PrgressBar.Value = (ProgressCounter / RecSAccs.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ' Only slots 0 to 4 are cleared; with the group column the closing balance lands
                ' in slot 5, which every kept row writes anyway.
                RSAName(0) = "" : RSAName(1) = "" : RSAName(2) = "" : RSAName(3) = "" : RSAName(4) = ""
                ParentIndx = 0
                TtlCreditTotal = 0.0
                PrintAmount = 0.0
                TtlDebitTotal = 0.0
                PrintAmt = 0.0
                ' By the column each value fills below, element 1 is the opening balance, 3 the
                ' debit, 2 the credit and 0 the closing balance, whatever the variable names
                ' suggest.
                rsaArr = Split(GetOpeningAndPrintAmount(RecSAccs.Fields("code").Value, CDate(ReportFilters(4)), RecSAccs.Fields("parentgrp").Value, True, CDate(ReportFilters(3))), ";")
                PrintAmt = rsaArr(0)
                TtlCreditTotal = rsaArr(1)
                TtlDebitTotal = rsaArr(2)
                PrintAmount = rsaArr(3)

                ' MOVED ONLY drops accounts with zero debit and zero credit; MOVED/CLOSING BAL
                ' also keeps accounts that have a nonzero closing balance.
                If ReportFilters(6) = "MOVED ONLY" Then
                    If TtlDebitTotal = 0.0 AndAlso PrintAmount = 0.0 Then GoTo NextAcc
                ElseIf ReportFilters(6) = "MOVED/CLOSING BAL" Then
                    If PrintAmt = 0.0 AndAlso TtlDebitTotal = 0.0 AndAlso PrintAmount = 0.0 Then GoTo NextAcc
                End If
                ' Filter 8 set to N hides zero-closing accounts on top of the movement filter.
                If ReportFilters(8) = "N" AndAlso PrintAmt = 0.0 Then
                    GoTo NextAcc
                End If
                ' Opening and closing totals are summed here as numbers and written to the footer
                ' after the loop, while debit and credit totals build up in Throw_Total_Footer row
                ' by row.
                CreditAmount = CreditAmount + TtlCreditTotal
                DebitAmount = DebitAmount + PrintAmt

                RSAName(ParentIndx) = RecSAccs.Fields("pname").Value
                ParentIndx = ParentIndx + 1
                If ReportFilters(7) = "Y" Then
                    RSAName(ParentIndx) = RecSAccs.Fields("grpName").Value
                    ParentIndx = ParentIndx + 1
                End If

                RSAName(ParentIndx) = ChangeNumericData(TtlCreditTotal, Label11)
                ParentIndx = ParentIndx + 1

                RSAName(ParentIndx) = NumberToWords.FormatAmount2(PrintAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ' The footer slot holds formatted text; a blank slot is seeded with 0 so CDbl can
                ' parse it before the amount is added and the sum reformatted.
                If Len(Trim(Throw_Total_Footer(ParentIndx))) = 0 Then
                    Throw_Total_Footer(ParentIndx) = 0
                End If
                Throw_Total_Footer(ParentIndx) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(ParentIndx)) + PrintAmount, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ParentIndx = ParentIndx + 1

                RSAName(ParentIndx) = NumberToWords.FormatAmount2(TtlDebitTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ParentIndx))) = 0 Then
                    Throw_Total_Footer(ParentIndx) = 0
                End If
                Throw_Total_Footer(ParentIndx) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(ParentIndx)) + TtlDebitTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ParentIndx = ParentIndx + 1

                RSAName(ParentIndx) = ChangeNumericData(PrintAmt, Label11)
                ParentIndx = ParentIndx + 1

                Dim Item As ListViewItem
                Item = New ListViewItem(RSAName)
                ' The Tag is a semicolon-separated descriptor of a follow-up report for this
                ' account: Rep5026 over the date range when the date type matches DateFormatTag,
                ' otherwise Monthlysummary over the range's months.
                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                    Item.Tag = "Rep5026;" & RecSAccs.Fields("pname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;"
                Else
                    ' In dd-MM-yyyy text the month digits sit at characters 4 and 5, which Mid
                    ' extracts and MonthName turns into a name.
                    Item.Tag = "Monthlysummary;ONE;;" & RecSAccs.Fields("pname").Value & ";" & MonthName(Mid(Format(CDate(ReportFilters(3)), "dd-MM-yyyy"), 4, 2)) & ";" & MonthName(Mid(Format(CDate(ReportFilters(4)), "dd-MM-yyyy"), 4, 2)) & ";"
                End If
                MastList.Items.Add(Item)
' Filtered accounts jump here so the recordset still advances.
NextAcc:
                RecSAccs.MoveNext()
            End While
            ' Opening and closing totals go to the footer slots of their columns: 1 and 4, or 2
            ' and 5 when the group column shifts them.
            If ReportFilters(7) = "Y" Then
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = ChangeNumericData(CreditAmount, Label11)
                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                    Throw_Total_Footer(5) = 0
                End If
                Throw_Total_Footer(5) = ChangeNumericData(DebitAmount, Label11)
            Else
                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                    Throw_Total_Footer(1) = 0
                End If
                Throw_Total_Footer(1) = ChangeNumericData(CreditAmount, Label11)

                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = ChangeNumericData(DebitAmount, Label11)
            End If
            MastList.EndUpdate()
            MastList.View = View.Details
            ' Runs after EndUpdate, and the returned array replaces the caller's footer array
            ' through ByRef.
            Throw_Total_Footer = UserDefinedFooterColumn(MastList, Throw_Total_Footer)
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' A completed run leaves reportAbort True, the same state the refresh branch sets.
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
