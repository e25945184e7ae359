' Builds a trial balance as a tree of groups and their ledgers in a ListView. The method first
' walks master1 from the root groups down two levels and records each node's name, code, order
' index, depth and parent in the ReportLoadData work table. It then computes each group's balance
' from the ledgers directly under it and writes that balance back to the table. A last query adds
' each node's children and grandchildren balances, and rows are emitted group by group, each
' followed by its ledgers, while Dr/Cr totals build up in Throw_Total_Footer. ReportReload and the
' ReportOptions flags gate repeated runs.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 choose all groups or one named group, 2 is the
    ''' report date, 3 is a column expression used to order ledgers, 4 and 5 keep zero-balance
    ''' ledgers and groups, 8 chooses the column layout, and 11 chooses opening or closing balance.
    ''' ReportReload and Throw_Total_Footer are passed ByRef so the caller sees the updated flag and
    ''' totals.
    ''' </summary>
    Public Sub loadTrial_Hierarchical_balance_old(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' This path runs only when RefreshReport is checked and a load has already run. It sets
        ' the same two option flags and hides the progress bar, just as a finished run does, and
        ' then returns without rebuilding the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Setting the flag here arms the check above, so the next call made while RefreshReport is
        ' checked returns early.
        ReportReload = True
        LableHading.Text = "Trial Balance (Tree View)"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Header and footer labels and Throw_Total_Footer are prepared before any total is added
        ' to them. The debit and credit totals below treat a blank slot as zero.
        StockValuationReport.AccountingPrintHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Account/Group Detail", 410, HorizontalAlignment.Left)
        ' When ReportFilters(8) is "Y" there are only two amount columns, and only ledgers fill
        ' them. Otherwise group amounts go in columns 1 and 3 and ledger amounts in columns 2 and
        ' 4. The slot numbers used for MstrVal and the footer further down follow this choice.
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)

        Else
            MastList.Columns.Add("Group Balance (Dr.)", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Group Balance (Cr.)", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
        End If

        StockValuationReport.CustomListView(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Custom labels are loaded after the columns exist, so they can apply to the columns added
        ' above.
        StockValuationReport.LoadReportCustomLabel("ClosingTrialHierarchicalBalanceOnly", MastList)

        ' Only slots 0 to 4 are cleared and filled for each row. The whole array is passed to each
        ' ListViewItem, so the remaining slots become empty subitems.
        Dim MstrVal(10) As String
        MastList.BeginUpdate()
        ' The two tests together cover every value of ReportFilters(0). With a single group, the
        ' header shows the name the user chose in ReportFilters(1).
        If ReportFilters(0) = "ALL" Then Lbl_Header2.Text = "All Groups"
        If ReportFilters(0) <> "ALL" Then Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
        ' The same ReportFilters(11) test later picks "<" or "<=" against the report date, so the
        ' header and the figures always match.
        If ReportFilters(11) = "Opening Balance" Then
            Lbl_Header4.Text = "Balance To Be Shown  :  Opening Bal."
        Else
            Lbl_Header4.Text = "Balance To Be Shown  :  Closing Bal."
        End If
        ' If the company date type matches DateFormatTag, the report date goes through
        ' GetCurrentdtPeriod. Any other date type is shown as dd-MM-yyyy.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then

            Lbl_Header5.Text = "Report as on : " & StockValuationReport.GetCurrentdtPeriod(ReportFilters(2))
        Else
            Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        Dim EntryTypeList1 As String
        '--------    for purchace invoice 
        '--------    ---------------- 27 for Purchace Invoice 26 for consumption voucher 36 for jab corder
        EntryTypeList1 = " and Vchtype not in (" & 27 & "," & 26 & ",36 "

        ' Voucher types 11, 4 and 5 are excluded unless the matching pure-inventory option allows
        ' them. With the setting off, the clause becomes " and Vchtype not in (27,26,36 ,11,4,5 )
        ' ". With all three options on, it stays "(27,26,36  )".
        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then EntryTypeList1 = EntryTypeList1 & "," & 11

            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then EntryTypeList1 = EntryTypeList1 & "," & 4
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then EntryTypeList1 = EntryTypeList1 & "," & 5
        Else
            EntryTypeList1 = EntryTypeList1 & "," & 11 & "," & 4 & "," & 5
        End If
        ' The closing bracket is added last, so the clause is complete whichever branches ran. It
        ' is added to every tran2 subquery below.
        EntryTypeList1 = EntryTypeList1 & " ) "


        Dim ActCstmTmp As String
        Dim ActDlrTmp As String
        Dim ActSplmanTmp As String
        Dim ActChrtoAcTmp As String
        Dim ActOthrTmp As String
        Dim ActTrmcndTmp As String
        ' Each variable holds the text from GCT for one fixed number. Later code joins these texts
        ' straight onto other text and splits them on commas.
        ActCstmTmp = "" & StockValuationReport.GCT(122) & ""
        ActDlrTmp = "" & StockValuationReport.GCT(123) & ""
        ActSplmanTmp = "" & StockValuationReport.GCT(124) & ""
        ActOthrTmp = "" & StockValuationReport.GCT(126) & ""
        ActChrtoAcTmp = "" & StockValuationReport.GCT(125) & ""
        ActTrmcndTmp = "" & StockValuationReport.GCT(127) & ""
        Dim BankAcType As String
        Dim CashAcType As String
        BankAcType = "" & StockValuationReport.GCT(115) & ""
        CashAcType = "" & StockValuationReport.GCT(108) & ""
        Dim Tmpvoucher As String

        Dim TmpBnkCshGrp As String

        Tmpvoucher = ""
        ' Tmpvoucher joins all eight lists and ends with "-1", so the result can be used as a
        ' comma-separated code list.
        Tmpvoucher = Tmpvoucher & "" & ActCstmTmp & "" & "" & ActDlrTmp & "" & "" & ActSplmanTmp & "" & "" & ActOthrTmp & "" & "" & ActChrtoAcTmp & "" & "" & ActTrmcndTmp & "" & "" & BankAcType & "" & "" & CashAcType & "" & "-1"


        TmpBnkCshGrp = ""
        ' TmpBnkCshGrp holds the same six lists as Tmpvoucher but leaves out BankAcType and
        ' CashAcType. Those two are tested on their own, and first, when groups are classified.
        TmpBnkCshGrp = TmpBnkCshGrp & "" & ActCstmTmp & "" & "" & ActDlrTmp & "" & "" & ActSplmanTmp & "" & "" & ActOthrTmp & "" & "" & ActChrtoAcTmp & "" & "" & ActTrmcndTmp & "" & "-1"


        Dim TmpStr As String
        ' Roots are either every top-level group (ParentGrp=0) or the single group whose code
        ' MasterName2Code returns for the chosen name. In the second case the chosen group becomes
        ' depth 0 of the tree.
        If ReportFilters(0) = "ALL" Then
            TmpStr = "Select Code,name,ParentGrp from master1 where mastertype=1 and ParentGrp=0 order by name "
        Else
            TmpStr = "Select Code,name,ParentGrp from master1 where mastertype=1 and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 1, 0) & " order by name "
        End If

        Dim TmpRcWork As New ADODB.Recordset
        ' This and the other master1 and tran2 queries use RunSqlQueryReturn. ReportLoadData is
        ' always reached through the RunTmpSql methods.
        TmpRcWork = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
        Dim RecordCnt As Double
        Dim J As Integer
        RecordCnt = 0
        ' ProgressCounter is not declared in this method and is reset before each of the two
        ' passes that drive the progress bar.
        ProgressCounter = 1

        Dim PrevMasterGrp As New ADODB.Recordset
        Dim PrevMasterAc As New ADODB.Recordset
        Dim tmpRec As New ADODB.Recordset


        Dim A1() As String
        Dim A() As Long
        Dim A2() As Integer
        Dim A3() As Integer
        Dim A4() As Integer
        Dim CntMasterVal As Integer

        ' These arrays run in parallel, one slot per tree node: A1 holds the name, A the code, A2
        ' the order index, A3 the depth and A4 the parent code. ReDim to 10000 gives indices 0 to
        ' 10000, and unfilled slots keep code 0.
        ReDim A1(10000)
        ReDim A(10000)
        ReDim A2(10000)
        ReDim A3(10000)
        ReDim A4(10000)

        ' CntMasterVal is the next free slot. Each node takes the index it receives while the tree
        ' is walked depth first.
        CntMasterVal = 0
        Do While TmpRcWork.EOF = False
            If StockValuationReport.ReportOptions.reportAbort = True Then
                Exit Sub
            End If
            ' The bar moves once per root group. For example, the 3rd of 4 roots sets it to 75.
            PrgressBar.Value = (ProgressCounter / TmpRcWork.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            ' A depth-0 row keeps its own ParentGrp as its parent. That value is 0 when
            ' ReportFilters(0) is "ALL".
            A1(CntMasterVal) = TmpRcWork.Fields("Name").Value
            A(CntMasterVal) = TmpRcWork.Fields("Code").Value
            ' Because A2 equals the insertion index, sorting by v2 later rebuilds this depth-first
            ' order. For example, root 10, child 20 and grandchild 30 get v2 = 0, 1, 2 and v3 = 0,
            ' 1, 2.
            A2(CntMasterVal) = CntMasterVal
            A3(CntMasterVal) = 0

            A4(CntMasterVal) = TmpRcWork.Fields("ParentGrp").Value
            CntMasterVal = CntMasterVal + 1
            ' Only mastertype=1 rows (groups) are collected into the tree. Ledgers are fetched
            ' later, per group, when balances are computed.
            TmpStr = "Select Code,name,mastertype from master1 where mastertype=1 and  ParentGrp in (" & TmpRcWork.Fields("code").Value & ")   order by mastertype,name "
            PrevMasterGrp = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
            Do While PrevMasterGrp.EOF = False
                A1(CntMasterVal) = PrevMasterGrp.Fields("Name").Value
                A(CntMasterVal) = PrevMasterGrp.Fields("Code").Value
                A2(CntMasterVal) = CntMasterVal
                ' A depth-1 node records the root's code as its parent, and that code is read from
                ' the outer recordset row that is still current.
                A3(CntMasterVal) = 1
                A4(CntMasterVal) = TmpRcWork.Fields("code").Value
                CntMasterVal = CntMasterVal + 1
                ' The text from GCT for the child's code is joined straight onto "-1" to close the
                ' IN list. The depth-2 groups therefore come from that list, not from a direct
                ' ParentGrp match.
                TmpStr = "Select Code,name from master1 where mastertype=1 and ParentGrp in (" & StockValuationReport.GCT(PrevMasterGrp.Fields("code").Value) & "-1)   order by name "
                PrevMasterAc = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
                Do While PrevMasterAc.EOF = False
                    A1(CntMasterVal) = PrevMasterAc.Fields("Name").Value
                    A(CntMasterVal) = PrevMasterAc.Fields("Code").Value
                    A2(CntMasterVal) = CntMasterVal
                    A3(CntMasterVal) = 2
                    ' A depth-2 node records the depth-1 code as its parent. This depth is as far
                    ' down as the tree goes.
                    A4(CntMasterVal) = PrevMasterGrp.Fields("code").Value
                    CntMasterVal = CntMasterVal + 1
                    PrevMasterAc.MoveNext()

                Loop
                PrevMasterGrp.MoveNext()

            Loop
            TmpRcWork.MoveNext()


        Loop

        ' The work table is emptied before it is refilled, so rows from an earlier run never mix
        ' with this one.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("Delete from ReportLoadData ", 1)
        ' The loop reads indices 0 to UBound-1 and skips any slot whose code is still 0. Only
        ' filled nodes are inserted.
        For J = 0 To UBound(A2) - 1
            ' TmpArr is declared inside the If block, and its New runs on each visit, so every
            ' insert starts with an empty list of six pairs.
            If A(J) <> 0 Then
                Dim TmpArr As New List(Of SqlFormatter.StringPair)

                TmpArr.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(A1(J))))
                ' V5 starts at 0 and is overwritten by the balance pass. V2, V3 and V4 hold order,
                ' depth and parent, matching the aliases used in the queries below.
                TmpArr.Add(New SqlFormatter.StringPair("V1", A(J)))
                TmpArr.Add(New SqlFormatter.StringPair("V2", A2(J)))
                TmpArr.Add(New SqlFormatter.StringPair("V3", A3(J)))
                TmpArr.Add(New SqlFormatter.StringPair("V4", A4(J)))
                TmpArr.Add(New SqlFormatter.StringPair("V5", 0))
                Dim SqlStrMN As String
                SqlStrMN = ""

                ' The column list and the value list are both built from the same TmpArr in the
                ' same order, so each key lines up with its value. Only T1 is quoted; the V values
                ' go in as plain numbers.
                SqlStrMN = " INSERT INTO ReportLoadData ("

                For Cnt = 0 To TmpArr.Count - 1
                    If Cnt > 0 Then
                        SqlStrMN = SqlStrMN & ","
                    End If
                    Dim Tmp As SqlFormatter.StringPair
                    Tmp = TmpArr.Item(Cnt)
                    SqlStrMN = SqlStrMN & "" & Tmp.Key & ""
                    Tmp = Nothing
                Next
                SqlStrMN = SqlStrMN & ") values ( "
                For Cnt = 0 To TmpArr.Count - 1
                    If Cnt > 0 Then
                        SqlStrMN = SqlStrMN & ","
                    End If
                    Dim Tmp As SqlFormatter.StringPair
                    Tmp = TmpArr.Item(Cnt)
                    SqlStrMN = SqlStrMN & "" & Tmp.Value & ""
                    Tmp = Nothing
                Next
                SqlStrMN = SqlStrMN & " )"
                AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(SqlStrMN, 1)
            End If
        Next
        Dim DateCrit As String
        Dim DateCrit2 As String

        ' For "Opening Balance" the report date itself is left out (dated <). Otherwise it is
        ' included (dated <=). DateCrit has no lower bound. DateCrit2 also starts at
        ' Comp_BooksFrom_Roman.
        If ReportFilters(11) = "Opening Balance" Then
            DateCrit = " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            DateCrit2 = " and dated >=  " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
        Else
            DateCrit = " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            DateCrit2 = " and dated >=  " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
        End If

        ' Sorting by v2 then v3 walks the nodes in the depth-first order they were inserted.
        TmpStr = "select t1 as grpName,v1 as Code,v2,v3,v4 as pgrp from ReportLoadData order by v2,v3"
        TmpRcWork = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)
        Dim GrpCodes() As String
        Dim grpbal As Double
        Dim IsLedger1 As Boolean
        Dim IsLedger2 As Boolean
        Dim IsLedger3 As Boolean
        Dim IsLedger4 As Boolean
        grpbal = 0
        ' The first pass fills only v5: the sum of balances of the ledgers directly under each
        ' group. Group totals through children are added later by the final query.
        Do While TmpRcWork.EOF = False
            IsLedger1 = False
            IsLedger2 = False
            IsLedger3 = False
            IsLedger4 = False
            ' Only one flag can be set. Bank codes are tested first, then cash codes, then
            ' TmpBnkCshGrp, and each later test runs only while every flag is still False. A group
            ' matches a list if either its own code or its parent's code is in it.
            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                GrpCodes = Split(BankAcType, ",")
                ' The loop stops before the last element of the split. For TmpBnkCshGrp that
                ' element is the trailing "-1".
                For J = 0 To UBound(GrpCodes) - 1
                    If GrpCodes(J) = TmpRcWork.Fields("Code").Value Then IsLedger4 = True
                    If GrpCodes(J) = TmpRcWork.Fields("pgrp").Value Then IsLedger4 = True
                Next
            End If


            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                GrpCodes = Split(CashAcType, ",")
                For J = 0 To UBound(GrpCodes) - 1
                    If GrpCodes(J) = TmpRcWork.Fields("code").Value Then IsLedger3 = True
                    If GrpCodes(J) = TmpRcWork.Fields("pgrp").Value Then IsLedger3 = True
                Next
            End If
            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                GrpCodes = Split(TmpBnkCshGrp, ",")
                For J = 0 To UBound(GrpCodes) - 1
                    If GrpCodes(J) = TmpRcWork.Fields("code").Value Then IsLedger2 = True
                    If GrpCodes(J) = TmpRcWork.Fields("pgrp").Value Then IsLedger2 = True
                Next
            End If

            ' A group that matches no list is handled in the default way, IsLedger1.
            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                IsLedger1 = True
            End If
            ' Exactly one flag is True, so exactly one inner SELECT is placed inside the derived
            ' table v.
            TmpStr = " select * from ("

            ' In the default case, each ledger's v12 is taken with the sum of its tran2 v8 amounts
            ' where trantype=0 and the voucher types are not excluded, with no start date
            ' (DateCrit).
            If IsLedger1 = True Then
                TmpStr = TmpStr & " select v12"
                TmpStr = TmpStr & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateCrit & "  and trantype = 0 "
                TmpStr = TmpStr & " " & EntryTypeList1 & "  group by  mastercode1 ) as bal"

                TmpStr = TmpStr & " from master1 where mastertype=2 and parentgrp in (" & TmpRcWork.Fields("code").Value & ")"
            End If

            ' Groups in the TmpBnkCshGrp lists, and cash groups just below, use DateCrit2, which
            ' counts only entries from the books start date onward.
            If IsLedger2 = True Then
                TmpStr = TmpStr & " select v12"

                TmpStr = TmpStr & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateCrit2 & "  and trantype = 0 "
                TmpStr = TmpStr & " " & EntryTypeList1 & "  group by  mastercode1 ) as bal "
                TmpStr = TmpStr & " from master1 where mastertype=2 and parentgrp in (" & TmpRcWork.Fields("code").Value & ")"

            End If

            If IsLedger3 = True Then

                TmpStr = TmpStr & " select v12"
                TmpStr = TmpStr & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateCrit2 & "  and trantype = 0 "
                TmpStr = TmpStr & " " & EntryTypeList1 & "  group by  mastercode1 ) as bal "

                TmpStr = TmpStr & " from master1 where mastertype=2  and parentgrp in (" & TmpRcWork.Fields("code").Value & ") "

            End If

            ' For bank-list groups, bal is the latest ClosingStockValuenew amount dated before the
            ' books start. The ledger's v12 counts only when the current date string equals the
            ' books-from date in dd-MM-yyyy; otherwise 0 is used in its place.
            If IsLedger4 = True Then
                TmpStr = TmpStr & " select "
                If StockValuationReport.CurrentDateString() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    TmpStr = TmpStr & "  v12, "
                Else
                    TmpStr = TmpStr & " 0 as v12, "
                End If
                TmpStr = TmpStr & " (select top 1 amount from ClosingStockValuenew  where "
                TmpStr = TmpStr & "  dated < " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                TmpStr = TmpStr & " and mastercode=master1.code  order by dated desc) as bal "
                TmpStr = TmpStr & " from master1 where mastertype=2 and parentgrp in (" & TmpRcWork.Fields("code").Value & " ) "

            End If
            ' The subquery returns one row per ledger under the group, each with v12 and a bal
            ' that is null when nothing matches.
            TmpStr = TmpStr & " ) as v "

            tmpRec = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
            ' grpbal is reset for each group. A null bal adds nothing, but v12 is always added.
            grpbal = 0
            Do While tmpRec.EOF = False
                If IsDBNull((tmpRec.Fields("bal").Value)) = False Then
                    If IsDBNull((tmpRec.Fields("bal").Value)) = False Then grpbal = grpbal + NumberToWords.FormatAmount(tmpRec.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                ' For example, ledgers with (v12, bal) of (100, -250) and (0, null) give grpbal =
                ' -150 for the group.
                grpbal = grpbal + tmpRec.Fields("v12").Value
                tmpRec.MoveNext()
            Loop
            ' Every ReportLoadData row with this code gets the group's ledger total in v5.
            TmpStr = "update ReportLoadData set v5=" & grpbal & " where v1=" & TmpRcWork.Fields("code").Value & " "
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(TmpStr, 1)
            TmpRcWork.MoveNext()
        Loop

        ' For each node the query returns its own v5, balval (the sum of v5 over rows whose parent
        ' is this node) and balval1 (the sum of v5 over this node's grandchildren). Either sum is
        ' null when there are none.
        TmpStr = "select t1 as grpName,v1 as Code,v2,v3,v4 as pgrp,v5"
        TmpStr = TmpStr & ",(select sum(v5) from ReportLoadData as RlD where RlD.v4=ReportLoadData.v1) as balval"
        ' The second subquery finds the children first (r1), then rows whose parent is one of
        ' those children.
        TmpStr = TmpStr & ",(select sum(v5) from ReportLoadData as RlD where RlD.v4 in (select v1 from ReportLoadData as r1 where  r1.v4=ReportLoadData.v1)) as balval1"
        TmpStr = TmpStr & " from ReportLoadData order by v2,v3"

        TmpRcWork = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(TmpStr, 1)

        IsLedger1 = False
        IsLedger2 = False
        IsLedger3 = False
        IsLedger4 = False
        Dim BalanceVal As Double
        BalanceVal = 0
        ' The second pass resets the counter so the bar counts nodes, and it applies the same
        ' classification as the first pass.
        ProgressCounter = 1
        Dim IsLedgerbal As Boolean
        IsLedgerbal = False

        ' For each node the loop adds one group row, then one row for each ledger directly under
        ' that group.
        Do While TmpRcWork.EOF = False
            If StockValuationReport.ReportOptions.reportAbort = True Then
                Exit Sub
            End If
            PrgressBar.Value = (ProgressCounter / TmpRcWork.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            IsLedger1 = False
            IsLedger2 = False
            IsLedger3 = False
            IsLedger4 = False
            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                GrpCodes = Split(BankAcType, ",")
                For J = 0 To UBound(GrpCodes) - 1
                    If GrpCodes(J) = TmpRcWork.Fields("Code").Value Then IsLedger4 = True
                    If GrpCodes(J) = TmpRcWork.Fields("pgrp").Value Then IsLedger4 = True
                Next
            End If


            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                GrpCodes = Split(CashAcType, ",")
                For J = 0 To UBound(GrpCodes) - 1
                    If GrpCodes(J) = TmpRcWork.Fields("code").Value Then IsLedger3 = True
                    If GrpCodes(J) = TmpRcWork.Fields("pgrp").Value Then IsLedger3 = True
                Next
            End If
            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                GrpCodes = Split(TmpBnkCshGrp, ",")
                For J = 0 To UBound(GrpCodes) - 1
                    If GrpCodes(J) = TmpRcWork.Fields("code").Value Then IsLedger2 = True
                    If GrpCodes(J) = TmpRcWork.Fields("pgrp").Value Then IsLedger2 = True
                Next
            End If

            If IsLedger1 = False And IsLedger2 = False And IsLedger3 = False And IsLedger4 = False Then
                IsLedger1 = True
            End If

            ' A node's total is v5 + balval + balval1, with nulls skipped. For example, root v5 0,
            ' child v5 -150 and grandchild v5 40 give a root total of -110.
            BalanceVal = 0
            IsLedgerbal = False
            ' Depth 0 rows are blue, unindented, and add to the footer's group totals. Depth 1 and
            ' 2 rows are indented two spaces and add no footer total.
            If TmpRcWork.Fields("v3").Value = 0 Then
                MstrVal(0) = ""
                MstrVal(1) = ""
                MstrVal(2) = ""
                MstrVal(3) = ""
                MstrVal(4) = ""
                If IsDBNull(TmpRcWork.Fields("V5").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("V5").Value
                If IsDBNull(TmpRcWork.Fields("balval").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("balval").Value
                If IsDBNull(TmpRcWork.Fields("balval1").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("balval1").Value
                IsLedgerbal = False
                ' ReportFilters(5) = "Y" shows every group. Otherwise only groups with a nonzero
                ' total are shown.
                If ReportFilters(5) = "Y" Then
                    IsLedgerbal = True
                Else
                    If BalanceVal <> 0 Then
                        IsLedgerbal = True
                    End If
                End If
                If IsLedgerbal = True Then
                    MstrVal(0) = TmpRcWork.Fields("grpName").Value

                    ' In the four-column layout a negative total goes in Group Balance (Dr.) as a
                    ' positive amount and a positive total goes in Group Balance (Cr.). With the
                    ' two-column layout, group rows show only the name.
                    If ReportFilters(8) = "N" Then
                        If BalanceVal < 0 Then
                            MstrVal(1) = NumberToWords.FormatAmount(BalanceVal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer slot is set to 0 before adding, so the first amount
                            ' has a number to add to. For example, a total of -110 adds 110 to
                            ' Throw_Total_Footer(1).
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = NumberToWords.FormatAmount(Throw_Total_Footer(1) + (BalanceVal * -1), 2)
                        End If
                        If BalanceVal > 0 Then
                            MstrVal(3) = NumberToWords.FormatAmount(BalanceVal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + BalanceVal, 2)
                        End If
                    End If
                    ' ReportMaxValueCalc is given the row values and the group code before the row
                    ' is added.
                    StockValuationReport.ReportMaxValueCalc(MastList, MstrVal, 0, 1, 1, 1, TmpRcWork.Fields("code").Value)
                    Dim ReportRow As System.Windows.Forms.ListViewItem
                    ReportRow = New System.Windows.Forms.ListViewItem(MstrVal)
                    ReportRow.ForeColor = Color.Blue

                    MastList.Items.Add(ReportRow)
                End If
            End If
            ' The depth tests are separate Ifs, but v3 holds one value, so only one of them runs.
            If TmpRcWork.Fields("v3").Value = 1 Then

                MstrVal(0) = ""
                MstrVal(1) = ""
                MstrVal(2) = ""
                MstrVal(3) = ""
                MstrVal(4) = ""
                If IsDBNull(TmpRcWork.Fields("V5").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("V5").Value
                If IsDBNull(TmpRcWork.Fields("balval").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("balval").Value
                If IsDBNull(TmpRcWork.Fields("balval1").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("balval1").Value
                IsLedgerbal = False
                If ReportFilters(5) = "Y" Then
                    IsLedgerbal = True
                Else
                    If BalanceVal <> 0 Then
                        IsLedgerbal = True
                    End If
                End If
                If IsLedgerbal = True Then
                    ' Depth 2 rows get the same two-space indent as depth 1, so their depth shows
                    ' only through their position in the list.
                    MstrVal(0) = "  " & TmpRcWork.Fields("grpName").Value
                    If ReportFilters(8) = "N" Then
                        If BalanceVal < 0 Then MstrVal(1) = NumberToWords.FormatAmount(BalanceVal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If BalanceVal > 0 Then MstrVal(3) = NumberToWords.FormatAmount(BalanceVal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    Dim ReportRow As System.Windows.Forms.ListViewItem
                    ReportRow = New System.Windows.Forms.ListViewItem(MstrVal)

                    MastList.Items.Add(ReportRow)
                End If
            End If
            If TmpRcWork.Fields("v3").Value = 2 Then

                MstrVal(0) = ""
                MstrVal(1) = ""
                MstrVal(2) = ""
                MstrVal(3) = ""
                MstrVal(4) = ""
                If IsDBNull(TmpRcWork.Fields("V5").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("V5").Value
                If IsDBNull(TmpRcWork.Fields("balval").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("balval").Value
                If IsDBNull(TmpRcWork.Fields("balval1").Value) = False Then BalanceVal = BalanceVal + TmpRcWork.Fields("balval1").Value
                IsLedgerbal = False
                If ReportFilters(5) = "Y" Then
                    IsLedgerbal = True
                Else
                    If BalanceVal <> 0 Then
                        IsLedgerbal = True
                    End If
                End If
                If IsLedgerbal = True Then
                    MstrVal(0) = "  " & TmpRcWork.Fields("grpName").Value
                    If ReportFilters(8) = "N" Then
                        If BalanceVal < 0 Then MstrVal(1) = NumberToWords.FormatAmount(BalanceVal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If BalanceVal > 0 Then MstrVal(3) = NumberToWords.FormatAmount(BalanceVal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    StockValuationReport.ReportMaxValueCalc(MastList, MstrVal, 0, 1, 1, 1, TmpRcWork.Fields("code").Value)
                    Dim ReportRow As System.Windows.Forms.ListViewItem
                    ReportRow = New System.Windows.Forms.ListViewItem(MstrVal)

                    MastList.Items.Add(ReportRow)
                End If
            End If


            ' The ledgers are fetched again with code, name and the ReportFilters(3) column as
            ' pname, using the same query shape as the first pass, so each ledger's amount matches
            ' what went into its group's v5.
            TmpStr = " select * from ("

            If IsLedger1 = True Then
                ' ReportFilters(3) is placed as it stands into the SELECT list, so it must be an
                ' expression master1 can evaluate.
                TmpStr = TmpStr & " select v12,code," & ReportFilters(3) & " as  pname,name"
                TmpStr = TmpStr & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateCrit & "  and trantype = 0 "
                TmpStr = TmpStr & " " & EntryTypeList1 & "  group by  mastercode1 ) as bal"

                TmpStr = TmpStr & " from master1 where mastertype=2 and parentgrp in (" & TmpRcWork.Fields("code").Value & ")"
            End If

            If IsLedger2 = True Then
                TmpStr = TmpStr & " select v12,code," & ReportFilters(3) & " as  pname,name"

                TmpStr = TmpStr & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateCrit2 & "  and trantype = 0 "
                TmpStr = TmpStr & " " & EntryTypeList1 & "  group by  mastercode1 ) as bal "
                TmpStr = TmpStr & " from master1 where mastertype=2 and parentgrp in (" & TmpRcWork.Fields("code").Value & ")"

            End If

            If IsLedger3 = True Then

                TmpStr = TmpStr & " select v12,code," & ReportFilters(3) & " as  pname,name"
                TmpStr = TmpStr & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateCrit2 & "  and trantype = 0 "
                TmpStr = TmpStr & " " & EntryTypeList1 & "  group by  mastercode1 ) as bal "

                TmpStr = TmpStr & " from master1 where mastertype=2  and parentgrp in (" & TmpRcWork.Fields("code").Value & ") "

            End If

            If IsLedger4 = True Then
                TmpStr = TmpStr & " select "
                If StockValuationReport.CurrentDateString() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    TmpStr = TmpStr & "  v12,code," & ReportFilters(3) & " as  pname,name "
                Else
                    TmpStr = TmpStr & " 0 as v12,code," & ReportFilters(3) & " as  pname,name "
                End If
                TmpStr = TmpStr & " ,(select top 1 amount from ClosingStockValuenew  where "
                TmpStr = TmpStr & "  dated < " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                TmpStr = TmpStr & " and mastercode=master1.code  order by dated desc) as bal "
                TmpStr = TmpStr & " from master1 where mastertype=2 and parentgrp in (" & TmpRcWork.Fields("code").Value & " ) "

            End If
            ' Ledgers under each group are listed in pname order.
            TmpStr = TmpStr & " ) as v order by pname"

            Dim TmpRcLedr As ADODB.Recordset
            TmpRcLedr = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
            ' grpbal here is one ledger's balance. It is reset for each ledger row and then gets
            ' its v12 and bal the same way as in the first pass.
            grpbal = 0
            Do While TmpRcLedr.EOF = False
                MstrVal(0) = ""
                MstrVal(1) = ""
                MstrVal(2) = ""
                MstrVal(3) = ""
                MstrVal(4) = ""
                grpbal = 0
                If IsDBNull((TmpRcLedr.Fields("bal").Value)) = False Then grpbal = grpbal + NumberToWords.FormatAmount(TmpRcLedr.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                grpbal = grpbal + TmpRcLedr.Fields("v12").Value

                IsLedgerbal = False
                ' ReportFilters(4) = "Y" keeps ledgers with a zero balance. Otherwise a ledger
                ' appears only if its balance is nonzero.
                If ReportFilters(4) = "Y" Then
                    IsLedgerbal = True
                Else
                    If grpbal <> 0 Then
                        IsLedgerbal = True
                    End If
                End If
                If IsLedgerbal = True Then
                    MstrVal(0) = "    " & TmpRcLedr.Fields("Name").Value
                    ' Four-column layout: a negative balance goes in Account Dr (slot 2) and
                    ' footer 2, a positive balance in Account Cr (slot 4) and footer 4. In the
                    ' two-column layout the same signs use slots and footers 1 and 2 instead.
                    If ReportFilters(8) = "N" Then
                        If grpbal < 0 Then
                            MstrVal(2) = NumberToWords.FormatAmount(grpbal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (grpbal * -1), 2)
                        End If
                        If grpbal > 0 Then
                            MstrVal(4) = NumberToWords.FormatAmount(grpbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = NumberToWords.FormatAmount(Throw_Total_Footer(4) + grpbal, 2)
                        End If

                    Else
                        ' For example, a balance of -150 puts 150 in the Account Dr column and
                        ' adds 150 to Throw_Total_Footer(1).
                        If grpbal < 0 Then
                            MstrVal(1) = NumberToWords.FormatAmount(grpbal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = NumberToWords.FormatAmount(Throw_Total_Footer(1) + (grpbal * -1), 2)
                        End If
                        If grpbal > 0 Then
                            MstrVal(2) = NumberToWords.FormatAmount(grpbal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + grpbal, 2)
                        End If

                    End If
                    StockValuationReport.ReportMaxValueCalc(MastList, MstrVal, 0, 1, 1, 1, TmpRcWork.Fields("code").Value)
                    Dim ReportRow As System.Windows.Forms.ListViewItem
                    ReportRow = New System.Windows.Forms.ListViewItem(MstrVal)

                    ' Ledger rows are colored Chocolate and indented four spaces, which sets them
                    ' apart from group rows.
                    ReportRow.ForeColor = Color.Chocolate
                    ' The Tag is a semicolon-separated string. It starts with a fixed key and
                    ' carries the ledger name, the books start date, the report date and the
                    ' ReportFilters(3) text, followed by fixed option values, for whatever code
                    ' reads this row's Tag.
                    ReportRow.Tag = "Rep5026;" & TmpRcLedr.Fields("Name").Value & ";" & StockValuationReport.ReportOptions.Comp_BooksFrom_Roman & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"

                    MastList.Items.Add(ReportRow)
                End If

                TmpRcLedr.MoveNext()
            Loop

            TmpRcWork.MoveNext()
        Loop

        ' EndUpdate pairs with the BeginUpdate made before the headers were set. The list is
        ' redrawn once, after every row has been added.
        MastList.EndUpdate()
        ' These are the same flags the early exit sets, so a finished run and a skipped run leave
        ' ReportOptions in the same state.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
