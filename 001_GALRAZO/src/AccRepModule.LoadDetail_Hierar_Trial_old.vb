' Builds a three-level trial balance of account groups and their accounts into a ListView, with
' opening, period debit, period credit and closing amounts for each row. It works in three passes.
' The first walks the group tree in master1 into the ReportLoadData table. The second sums each
' group's own accounts from tran2 or ClosingStockValuenew into that table. The third reads the
' table back with child and grandchild totals rolled up, then writes one row per group followed by
' one row per account, while adding account amounts into Throw_Total_Footer. ReportFilters is read
' by position throughout, and the ReportState flags and the shared ProgressCounter tie the method
' to the caller's refresh and abort handling.
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class AccRepModule

    'This Hierarchial Trial Detailed Report Duplicate
    Sub LoadDetail_Hierar_Trial_old(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' voucherarr takes the comma-separated pieces of each code list while a group is being
        ' classified. mArray is the row buffer that each new ListViewItem is built from.
        Dim voucherarr() As String
        Dim mArray() As String
        ' gtotalbalclose is the closing figure of the current row: opening plus debit plus credit,
        ' with debits carried as negative amounts.
        Dim gtotalbalclose As Double
        ' Editstring, ExpDet, BankMasterCode and CalledFromDebtorsReport are exclusive flags. For
        ' every group row exactly one ends up True, and that flag picks which SELECT builds the
        ' balances.
        Dim Editstring As Boolean

        Dim CalledFromDebtorsReport As Boolean
        Dim ExpDet As Boolean

        ' ExceptExpDet joins six code strings and a trailing -1 into the third list tested during
        ' classification.
        Dim ExceptExpDet As String

        Dim BankMasterCode As Boolean

        Dim Bankcondition As String
        Dim ExpDetcondition As String
        Dim condition As String

        ' A call made while RefreshReport is ticked and a load has already been flagged rebuilds
        ' nothing. It raises reportAbort, which the row loops below poll on every row, hides the
        ' progress bar and returns.
        If RefreshReport.Checked And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

            Exit Sub
        End If
        ' Once set here, ReportReload is never cleared by this method.
        ReportReload = True
        LableHading.Text = "Trial Bal. (Tree View Detailed)"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call Heading_All_Done_old(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Account/Group Detail", 410, HorizontalAlignment.Left)
        ' When ReportFilters(5) is "Y", the opening and closing figures are split into separate Dr
        ' and Cr columns, giving seven columns instead of five. The row code below fills mArray in
        ' the same two layouts.
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Opening Bal (Dr.)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Opening Bal (Cr.)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Opening Balance", 200, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Debit Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 200, HorizontalAlignment.Right)
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Closing Bal (Dr.)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal (Cr.)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Closing Balance", 200, HorizontalAlignment.Right)
        End If

        List_Formatting(MastList)

        'Display in details view
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        'reading formating from data base
        report_Formating("ClosingTrialHierarchicalDetailed", MastList)

        ' mArray has 11 slots, 0 to 10. Only slots 0 to 7 are blanked before each row, and only as
        ' many slots as there are columns are visible.
        ReDim mArray(10)

        ' ReportFilters(0) is "ALL" to report every top-level group. Otherwise ReportFilters(1)
        ' names the single group to report on.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Groups"
        End If

        If ReportFilters.Item(0) <> "ALL" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
        End If

        ' The date text follows the company date type: GetDateText when it equals DateFormatTag,
        ' otherwise a fixed dd-MM-yyyy format of ReportFilters(2) and ReportFilters(3).
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & GetDateText(ReportFilters.Item(2)) & " To : " & GetDateText(ReportFilters.Item(3))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If

        Dim Add10 As String
        ' Add10 is a NOT IN filter on voucher type, appended to every tran2 sum. 27, 26 and 36 are
        ' always excluded. Each of 11, 4 and 5 is excluded unless the pure-inventory setting is on
        ' and its matching option is enabled. With the setting off, the clause reads " and Vchtype
        ' not in (27,26,36 ,11,4,5 ) ".
        Add10 = " and Vchtype not in (" & 27 & "," & 26 & ",36 "

        If AppGlobals.InventorySettings.AccountingPureInventoryVch Then
            If Not AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue Then
                Add10 = Add10 & "," & 11
            End If

            If Not AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece Then
                Add10 = Add10 & "," & 4
            End If
            If Not AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans Then
                Add10 = Add10 & "," & 5
            End If
        Else
            Add10 = Add10 & "," & 11 & "," & 4 & "," & 5
        End If

        ' The list always holds at least the three fixed values, so the IN list is never empty.
        Add10 = Add10 & " ) "

        ' Each code string wraps CodeToString of a fixed number in L.RepV. The strings are later
        ' split on commas and compared with group codes.
        Dim ExpDetcode As String = L.RepV & CodeToString(122) & L.RepV
        Dim ExpDetcode1 As String = L.RepV & CodeToString(123) & L.RepV
        Dim ExpDetcode2 As String = L.RepV & CodeToString(124) & L.RepV
        Dim Bankcode As String = L.RepV & CodeToString(126) & L.RepV
        Dim Incode As String = L.RepV & CodeToString(125) & L.RepV
        Dim Debtcode As String = L.RepV & CodeToString(127) & L.RepV
        ' Bankcondition is tested first and ExpDetcondition second, both before ExceptExpDet.
        Bankcondition = L.RepV & CodeToString(115) & L.RepV
        ExpDetcondition = L.RepV & CodeToString(108) & L.RepV

        ExceptExpDet = ""
        ExceptExpDet = ExceptExpDet & "" & ExpDetcode & "" & ExpDetcode1 & "" & ExpDetcode2 & "" & Bankcode & "" & Incode & "" & Debtcode & "-1"

        ' With "ALL", the roots are the groups whose ParentGrp is 0. Otherwise MasterName2Code
        ' looks up the named group's code, and that group becomes the only root, whatever its own
        ' parent is.
        If ReportFilters.Item(0) = "ALL" Then
            condition = "Select Code,name,ParentGrp from master1 where mastertype=1 and ParentGrp=0 order by name "
        Else
            condition = "Select Code,name,ParentGrp from master1 where mastertype=1 and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(1), 1, 0) & " order by name "
        End If

        ' rs is reused: first for the root groups, then for both ReportLoadData reads. rs1 is
        ' reused for children, per-group sums and account lists.
        Dim rs, rs1, rs2, rs3 As ADODB.Recordset, voqty As Double
        rs = New ADODB.Recordset
        ' Roots are read ordered by name, so that is the top-level order of the report.
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(condition, 1)

        Dim Dated As String
        Dim Dateds As String
        Dim Datedop As String
        voqty = 0


        ' ProgressCounter is not declared in this method. It is reset to 1 before each loop that
        ' drives the progress bar.
        ProgressCounter = 1
        rs1 = New ADODB.Recordset
        rs2 = New ADODB.Recordset
        rs3 = New ADODB.Recordset

        ' The tree is collected into five parallel arrays of 10001 slots: name, code, running
        ' order index, depth (0, 1 or 2) and parent code. A tree with more than 10001 groups
        ' raises an IndexOutOfRangeException on the array write.
        Dim itemarray(10000) As String, itemcode(10000) As Long, lvlarray(10000), parray(10000), pgrp(10000) As Integer

        Dim k As Integer
        k = 0

        Dim sqlstr As String

        Dim A As Integer

        ' The walk is depth-first. Each root is stored, then each of its children, and each child
        ' is followed at once by its own children. The slot order is therefore root, child, that
        ' child's children, next child, and so on. Only three levels are read.
        While Not rs.EOF
            ' The abort check runs once per root and returns before ReportLoadData is touched.
            If ReportState.reportAbort Then
                Exit Sub
            End If
            ' The bar tracks roots only. With 4 roots it reads 25, 50, 75 and then 100.
            PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            itemarray(k) = rs.Fields("Name").Value
            itemcode(k) = rs.Fields("Code").Value

            ' lvlarray holds the slot index itself, so sorting ReportLoadData by v2 later replays
            ' this exact depth-first order.
            lvlarray(k) = k

            parray(k) = 0
            ' A root keeps its real parent code in pgrp. With "ALL" that parent is 0.
            pgrp(k) = rs.Fields("ParentGrp").Value

            k = k + 1


            ' Children are the groups whose ParentGrp is the root's code. Ordering by mastertype
            ' has no effect because mastertype is fixed at 1, so children come out by name.
            sqlstr = "Select Code,name,mastertype from master1 where mastertype=1 and  ParentGrp in (" & rs.Fields("code").Value & ")   order by mastertype,name "
            rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

            While Not rs1.EOF


                itemarray(k) = rs1.Fields("Name").Value
                itemcode(k) = rs1.Fields("Code").Value

                lvlarray(k) = k
                parray(k) = 1
                ' A child records the root's code as its parent. The roll-up query later finds
                ' direct children through this value.
                pgrp(k) = rs.Fields("code").Value
                k = k + 1

                ' Grandchildren are found with an IN list made of CodeToString of the child's code
                ' followed by -1, rather than the child's code alone.
                sqlstr = "Select Code,name from master1 where mastertype=1 and ParentGrp in (" & CodeToString(CLng(rs1.Fields("code").Value)) & "-1)   order by name "
                rs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

                While Not rs2.EOF


                    itemarray(k) = rs2.Fields("Name").Value
                    itemcode(k) = rs2.Fields("Code").Value

                    lvlarray(k) = k
                    parray(k) = 2
                    ' Every row found here records the child as its parent, whichever code in the
                    ' IN list it matched.
                    pgrp(k) = rs1.Fields("code").Value
                    k = k + 1



                    rs2.MoveNext()
                End While
                rs1.MoveNext()

            End While

            rs.MoveNext()
        End While

        ' ReportLoadData is emptied first so that rows from an earlier run cannot join the new
        ' tree or its roll-ups.
        AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("Delete from ReportLoadData ", 1)

        Dim Avi As Integer
        ' Copies the filled slots into ReportLoadData. Slots never written keep code 0, so the
        ' loop ends at the first of them; it would also end early at a group whose code is 0.
        For Avi = 0 To UBound(lvlarray) - 1
            If itemcode(Avi) = 0 Then Exit For

            Dim SQryKeyFld As New List(Of SqlFormatter.StringPair)
            ' T1 takes the quoted name, and V1 to V4 take code, order index, depth and parent
            ' code. V5 to V7 hold the opening, debit and credit totals; they start at 0 and are
            ' set in the next pass.
            SQryKeyFld.Add(New SqlFormatter.StringPair("T1", SqlFormatter.QuoteSqlString(itemarray(Avi))))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V1", CStr(CDbl(itemcode(Avi)))))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V2", CStr(CDbl(lvlarray(Avi)))))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V3", CStr(CDbl(parray(Avi)))))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V4", CStr(CDbl(pgrp(Avi)))))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V5", CStr(0.0)))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V6", CStr(0.0)))
            SQryKeyFld.Add(New SqlFormatter.StringPair("V7", CStr(0.0)))

            sqlstr = ""
            ' The column list and the values list are built from the same pairs in the same order.
            ' For a root with code 12 in slot 0, the statement reads INSERT INTO ReportLoadData
            ' (T1,V1,V2,V3,V4,V5,V6,V7) values ( quoted name,12,0,0,0,0,0,0 ).
            sqlstr = " INSERT INTO ReportLoadData ("


            For A = 0 To SQryKeyFld.Count - 1
                Dim aKeyFld As SqlFormatter.StringPair = SQryKeyFld(A)

                If (A > 0) Then sqlstr = sqlstr & (",")
                sqlstr = sqlstr & (aKeyFld.Key)
                aKeyFld = Nothing
            Next
            sqlstr = sqlstr & (") values ( ")

            For A = 0 To SQryKeyFld.Count - 1
                Dim aKeyFld As SqlFormatter.StringPair = SQryKeyFld(A)

                If (A > 0) Then sqlstr = sqlstr + (",")
                sqlstr = sqlstr + (aKeyFld.Value)

                aKeyFld = Nothing
            Next
            sqlstr = sqlstr + (" )")
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute(sqlstr, 1)
        Next


        ' Dateds covers everything before the From date. Datedop runs from books-from, included,
        ' to before the From date. Dated is the From-to-To period, with both ends included.
        Dateds = " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " "
        Datedop = " and dated >=  " & SqlFormatter.FormatDateLiteral(ReportState.Comp_BooksFrom_Roman, 0, False) & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " "

        ' Dated is used by every debit and credit sum, so the period columns are the same
        ' whichever branch a group takes.
        Dated = " and dated >=  " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & " "


        ' Reads the tree back in slot order. v2 is unique, so v3 never breaks a tie.
        sqlstr = "select t1 as grpName,v1 as Code,v2,v3,v4 as pgrp from ReportLoadData order by v2,v3"

        rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sqlstr, 1)
        Dim closbal1 As Double = 0, closbal2 As Double = 0, closbal3 As Double = 0


        ' In the second pass, each group's own accounts are summed into v5, v6 and v7 of its
        ' ReportLoadData row. Nothing is rolled up to parent groups yet.
        While Not rs.EOF
            Editstring = False
            ExpDet = False
            BankMasterCode = False
            CalledFromDebtorsReport = False

            ' The lists are tried in a fixed order and the first match wins. Bankcondition sets
            ' CalledFromDebtorsReport, ExpDetcondition sets BankMasterCode, ExceptExpDet sets
            ' ExpDet, and a group in none of them gets Editstring. A group matches when its own
            ' code or its direct parent's code is in the list. A depth-2 group whose root is
            ' listed but whose parent is not therefore falls through.
            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                voucherarr = Split(Bankcondition, ",")
                ' UBound - 1 stops before the last piece Split returns, so whatever follows the
                ' final comma is never compared.
                For A = 0 To UBound(voucherarr) - 1
                    If voucherarr(A) = rs.Fields("Code").Value Then CalledFromDebtorsReport = True
                    If voucherarr(A) = rs.Fields("pgrp").Value Then CalledFromDebtorsReport = True
                Next
            End If

            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                voucherarr = Split(ExpDetcondition, ",")
                For A = 0 To UBound(voucherarr) - 1
                    If voucherarr(A) = rs.Fields("code").Value Then BankMasterCode = True
                    If voucherarr(A) = rs.Fields("pgrp").Value Then BankMasterCode = True
                Next
            End If


            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                voucherarr = Split(ExceptExpDet, ",")
                For A = 0 To UBound(voucherarr) - 1
                    If voucherarr(A) = rs.Fields("code").Value Then ExpDet = True
                    If voucherarr(A) = rs.Fields("pgrp").Value Then ExpDet = True
                Next
            End If
            ' Editstring is the fallback, which is why exactly one flag is set for every row.
            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                Editstring = True
            End If

            ' Only one of the four branches below appends a SELECT, so the derived table v always
            ' wraps a single query.
            sqlstr = " select * from ("
            ' In the default branch, bal is the sum of v8 for each account before the From date.
            ' Debit sums the negative v8 and credit the positive v8 between From and To. Every sum
            ' also requires trantype 0 and applies Add10.
            If Editstring = True Then
                sqlstr = sqlstr & " select v12"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Dateds & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as bal"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 < 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as debit"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 > 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as credit"
                ' parentgrp in (group code) takes only accounts that sit directly under the group.
                ' Accounts of its subgroups reach it later through the roll-up query.
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & ")"
            End If
            If ExpDet = True Then
                sqlstr = sqlstr & " select v12"
                ' For this branch the opening balance starts at the books-from date rather than
                ' at the very beginning.
                sqlstr = sqlstr & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Datedop & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as bal "
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 < 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as debit"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 > 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & ")"
            End If

            ' Builds the same query as the ExpDet branch, so the opening counts only entries from
            ' books-from up to the From date.
            If BankMasterCode = True Then
                sqlstr = sqlstr & " select v12"
                sqlstr = sqlstr & ", (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Datedop & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as bal "
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 < 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as debit"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 > 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2  and parentgrp in (" & rs.Fields("code").Value & ") "
            End If


            ' In this branch the opening is the latest ClosingStockValuenew amount dated before
            ' books-from, and debit and credit are fixed at 0. v12 is kept only when
            ' GetBooksFromDateText equals the books-from date in dd-MM-yyyy form; otherwise it
            ' reads as 0.
            If CalledFromDebtorsReport = True Then
                sqlstr = sqlstr & " select "
                If GetBooksFromDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    sqlstr = sqlstr & "  v12, "
                Else
                    sqlstr = sqlstr & " 0 as v12, "
                End If

                sqlstr = sqlstr & " (select top 1 amount from ClosingStockValuenew  where "
                sqlstr = sqlstr & "  dated < " & SqlFormatter.FormatDateLiteral(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                sqlstr = sqlstr & " and mastercode=master1.code  order by dated desc) as bal "

                sqlstr = sqlstr & " , 0 as debit"
                sqlstr = sqlstr & " , 0 as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & " ) "
            End If

            sqlstr = sqlstr & " ) as v "
            rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            closbal1 = 0
            closbal2 = 0
            closbal3 = 0
            ' For each account, bal and v12 are added to the opening, debit to the debit total and
            ' credit to the credit total. bal, debit and credit are passed through FormatAmount
            ' with the currency decimal places before being added. A NULL sum, from an account
            ' with no matching entries, is skipped.
            While Not rs1.EOF
                If Not IsDBNull(rs1.Fields("bal").Value) Then
                    closbal1 = closbal1 + NumberToWords.FormatAmount(rs1.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                ' v12 is added on top of bal in every branch. Only the debtors-type branch can
                ' force it to 0.
                closbal1 = closbal1 + rs1.Fields("v12").Value
                If Not IsDBNull(rs1.Fields("debit").Value) Then
                    closbal2 = closbal2 + NumberToWords.FormatAmount(rs1.Fields("debit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(rs1.Fields("credit").Value) Then
                    closbal3 = closbal3 + NumberToWords.FormatAmount(rs1.Fields("credit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                rs1.MoveNext()
            End While
            ' Only the group's own totals are written here. The WHERE matches on v1, so every row
            ' carrying this group code receives the same figures.
            AppGlobals.QueryExecutor.RunTmpSqlQueryExecute("update ReportLoadData set v5=" & closbal1 & ",v6=" & closbal2 & ",v7=" & closbal3 & " where v1=" & rs.Fields("code").Value & " ", 1)

            rs.MoveNext()
        End While

        ' The third query adds roll-ups. balval, baldrval and balcrval sum v5, v6 and v7 over rows
        ' whose parent v4 is this row. The columns ending in 1 sum over rows whose parent is one
        ' of those children. A group's figure is therefore its own total plus its children's plus
        ' its grandchildren's.
        sqlstr = "select t1 as grpName,v1 as Code,v2,v3,v4 as pgrp,v5,v6,v7"
        sqlstr = sqlstr & ",(select sum(v5) from ReportLoadData as RlD where RlD.v4=ReportLoadData.v1) as balval"
        sqlstr = sqlstr & ",(select sum(v5) from ReportLoadData as RlD where RlD.v4 in (select v1 from ReportLoadData as r1 where  r1.v4=ReportLoadData.v1)) as balval1"
        sqlstr = sqlstr & ",(select sum(v6) from ReportLoadData as RlD where RlD.v4=ReportLoadData.v1) as baldrval"
        sqlstr = sqlstr & ",(select sum(v6) from ReportLoadData as RlD where RlD.v4 in (select v1 from ReportLoadData as r1 where  r1.v4=ReportLoadData.v1)) as baldrval1"
        sqlstr = sqlstr & ",(select sum(v7) from ReportLoadData as RlD where RlD.v4=ReportLoadData.v1) as balcrval"
        sqlstr = sqlstr & ",(select sum(v7) from ReportLoadData as RlD where RlD.v4 in (select v1 from ReportLoadData as r1 where  r1.v4=ReportLoadData.v1)) as balcrval1"

        sqlstr = sqlstr & " from ReportLoadData order by v2,v3"

        ' For example, take a root whose own opening is 100, with one child at 50 and a grandchild
        ' under that child at 20. The root shows 100 + 50 + 20 = 170 and the child shows 50 + 20 =
        ' 70. The grandchild shows 20, because both of its roll-ups are NULL.
        rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn(sqlstr, 1)

        Editstring = False
        ExpDet = False
        BankMasterCode = False
        CalledFromDebtorsReport = False

        closbal1 = 0
        closbal2 = 0
        closbal3 = 0
        gtotalbalclose = 0
        ' ProgressCounter restarts at 1, so the bar now tracks every group row in ReportLoadData.
        ProgressCounter = 1
        Dim ChkID As Boolean
        Dim M As Integer
        ChkID = False
        M = 0
        ' For each group, the final pass writes a summary row with rolled-up figures, then one row
        ' for each account directly under that group.
        While Not rs.EOF
            If ReportState.reportAbort Then
                Exit Sub
            End If
            PrgressBar.Value = (ProgressCounter / rs.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            Editstring = False
            ExpDet = False
            BankMasterCode = False
            CalledFromDebtorsReport = False

            ' This is the same first-match classification as the second pass. Because it picks the
            ' same branch, the account rows listed below use the same query as the one that fed
            ' the group totals.
            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                voucherarr = Split(Bankcondition, ",")
                For A = 0 To UBound(voucherarr) - 1
                    If voucherarr(A) = rs.Fields("Code").Value Then CalledFromDebtorsReport = True
                    If voucherarr(A) = rs.Fields("pgrp").Value Then CalledFromDebtorsReport = True
                Next
            End If

            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                voucherarr = Split(ExpDetcondition, ",")
                For A = 0 To UBound(voucherarr) - 1
                    If voucherarr(A) = rs.Fields("code").Value Then BankMasterCode = True
                    If voucherarr(A) = rs.Fields("pgrp").Value Then BankMasterCode = True
                Next
            End If

            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                voucherarr = Split(ExceptExpDet, ",")
                For A = 0 To UBound(voucherarr) - 1
                    If voucherarr(A) = rs.Fields("code").Value Then ExpDet = True
                    If voucherarr(A) = rs.Fields("pgrp").Value Then ExpDet = True
                Next
            End If

            If Editstring = False And ExpDet = False And BankMasterCode = False And CalledFromDebtorsReport = False Then
                Editstring = True
            End If
            ' Totals are reset for every group, so one group's figures never carry into the next.
            closbal1 = 0
            closbal2 = 0
            closbal3 = 0
            gtotalbalclose = 0

            ChkID = False
            ' Depth-0 rows are unindented and blue. The depth-1 and depth-2 blocks below differ
            ' only in indent and keep the default colour.
            If rs.Fields("v3").Value = 0 Then
                mArray(0) = ""
                mArray(1) = ""
                mArray(2) = ""
                mArray(3) = ""
                mArray(4) = ""
                mArray(5) = ""
                mArray(6) = ""
                mArray(7) = ""
                ' A NULL roll-up means there are no child or grandchild rows, and it is skipped.
                If Not IsDBNull(rs.Fields("v5").Value) Then
                    closbal1 = closbal1 + rs.Fields("v5").Value
                End If
                If Not IsDBNull(rs.Fields("balval").Value) Then
                    closbal1 = closbal1 + rs.Fields("balval").Value
                End If
                If Not IsDBNull(rs.Fields("balval1").Value) Then
                    closbal1 = closbal1 + rs.Fields("balval1").Value
                End If


                If Not IsDBNull(rs.Fields("v6").Value) Then
                    closbal2 = closbal2 + rs.Fields("v6").Value
                End If
                If Not IsDBNull(rs.Fields("baldrval").Value) Then
                    closbal2 = closbal2 + rs.Fields("baldrval").Value
                End If
                If Not IsDBNull(rs.Fields("baldrval1").Value) Then
                    closbal2 = closbal2 + rs.Fields("baldrval1").Value
                End If


                If Not IsDBNull(rs.Fields("v7").Value) Then
                    closbal3 = closbal3 + rs.Fields("v7").Value
                End If
                If Not IsDBNull(rs.Fields("balcrval").Value) Then
                    closbal3 = closbal3 + rs.Fields("balcrval").Value
                End If
                If Not IsDBNull(rs.Fields("balcrval1").Value) Then
                    closbal3 = closbal3 + rs.Fields("balcrval1").Value
                End If


                ' Debits are negative and credits positive. An opening of -500, debit of -200 and
                ' credit of 300 therefore give a closing of -400.
                gtotalbalclose = closbal1 + closbal2 + closbal3

                ChkID = False
                ' When ReportFilters(7) is "Y", every group is shown. Otherwise a group is shown
                ' only when its opening, debit or credit is non-zero, so a group whose figures net
                ' to a zero closing is still shown.
                If ReportFilters.Item(7) = "Y" Then ChkID = True Else If Not (closbal1 = 0) Or Not (closbal2 = 0) Or Not (closbal3 = 0) Then ChkID = True

                If ChkID = True Then


                    ' ListViewItem takes mArray as the text of the item and its subitems, in
                    ' column order.
                    mArray(0) = rs.Fields("grpName").Value

                    If ReportFilters.Item(5) = "Y" Then
                        ' In split mode, a negative opening goes, made positive, into the Dr
                        ' column and a positive one into the Cr column; zero fills neither. The
                        ' debit total is negated so it shows positive. With the figures above, the
                        ' row shows Dr opening 500, debit 200, credit 300 and Dr closing 400.
                        If closbal1 < 0 Then mArray(1) = NumberToWords.FormatAmount(closbal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If closbal1 > 0 Then mArray(2) = NumberToWords.FormatAmount(closbal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(3) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(4) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If gtotalbalclose < 0 Then mArray(5) = NumberToWords.FormatAmount(gtotalbalclose * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If gtotalbalclose > 0 Then mArray(6) = NumberToWords.FormatAmount(gtotalbalclose, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        ' In single-column mode, the signed opening and closing are handed to
                        ' FormatBalance together with Label11.
                        mArray(1) = FormatBalance(closbal1, Label11)
                        mArray(2) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(3) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(4) = FormatBalance(gtotalbalclose, Label11)
                    End If


                    ' List_EntryItems receives the row and the group code before the item is added
                    ' to the list.
                    List_EntryItems(MastList, mArray, 0, 1, 1, 1, CLng(rs.Fields("code").Value))
                    Dim lvi As New ListViewItem(mArray)

                    lvi.ForeColor = Color.Blue
                    MastList.Items.Add(lvi)
                End If

            End If

            ' Depth-1 groups use the same sums and filter as depth 0.
            If rs.Fields("v3").Value = 1 Then
                mArray(0) = ""
                mArray(1) = ""
                mArray(2) = ""
                mArray(3) = ""
                mArray(4) = ""
                mArray(5) = ""
                mArray(6) = ""
                mArray(7) = ""

                If Not IsDBNull(rs.Fields("v5").Value) Then
                    closbal1 = closbal1 + rs.Fields("v5").Value
                End If
                If Not IsDBNull(rs.Fields("balval").Value) Then
                    closbal1 = closbal1 + rs.Fields("balval").Value
                End If
                If Not IsDBNull(rs.Fields("balval1").Value) Then
                    closbal1 = closbal1 + rs.Fields("balval1").Value
                End If


                If Not IsDBNull(rs.Fields("v6").Value) Then
                    closbal2 = closbal2 + rs.Fields("v6").Value
                End If
                If Not IsDBNull(rs.Fields("baldrval").Value) Then
                    closbal2 = closbal2 + rs.Fields("baldrval").Value
                End If
                If Not IsDBNull(rs.Fields("baldrval1").Value) Then
                    closbal2 = closbal2 + rs.Fields("baldrval1").Value
                End If

                If Not IsDBNull(rs.Fields("v7").Value) Then
                    closbal3 = closbal3 + rs.Fields("v7").Value
                End If
                If Not IsDBNull(rs.Fields("balcrval").Value) Then
                    closbal3 = closbal3 + rs.Fields("balcrval").Value
                End If
                If Not IsDBNull(rs.Fields("balcrval1").Value) Then
                    closbal3 = closbal3 + rs.Fields("balcrval1").Value
                End If


                gtotalbalclose = closbal1 + closbal2 + closbal3

                ChkID = False
                If ReportFilters.Item(7) = "Y" Then ChkID = True Else If Not (closbal1 = 0) Or Not (closbal2 = 0) Or Not (closbal3 = 0) Then ChkID = True

                If ChkID = True Then

                    ' Three spaces of indent mark a depth-1 group.
                    mArray(0) = "   " & rs.Fields("grpName").Value

                    If ReportFilters.Item(5) = "Y" Then
                        If closbal1 < 0 Then mArray(1) = NumberToWords.FormatAmount(closbal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If closbal1 > 0 Then mArray(2) = NumberToWords.FormatAmount(closbal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(3) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(4) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If gtotalbalclose < 0 Then mArray(5) = NumberToWords.FormatAmount(gtotalbalclose * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If gtotalbalclose > 0 Then mArray(6) = NumberToWords.FormatAmount(gtotalbalclose, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        mArray(1) = FormatBalance(closbal1, Label11)
                        mArray(2) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(3) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(4) = FormatBalance(gtotalbalclose, Label11)
                    End If

                    List_EntryItems(MastList, mArray, 0, 1, 1, 1, CLng(rs.Fields("code").Value))
                    Dim lvi As New ListViewItem(mArray)

                    MastList.Items.Add(lvi)
                End If

            End If

            ' Depth-2 groups are the lowest group level read, so their roll-ups are always NULL.
            If rs.Fields("v3").Value = 2 Then
                mArray(0) = ""
                mArray(1) = ""
                mArray(2) = ""
                mArray(3) = ""
                mArray(4) = ""
                mArray(5) = ""
                mArray(6) = ""
                mArray(7) = ""

                If Not IsDBNull(rs.Fields("v5").Value) Then
                    closbal1 = closbal1 + rs.Fields("v5").Value
                End If
                If Not IsDBNull(rs.Fields("balval").Value) Then
                    closbal1 = closbal1 + rs.Fields("balval").Value
                End If
                If Not IsDBNull(rs.Fields("balval1").Value) Then
                    closbal1 = closbal1 + rs.Fields("balval1").Value
                End If


                If Not IsDBNull(rs.Fields("v6").Value) Then
                    closbal2 = closbal2 + rs.Fields("v6").Value
                End If
                If Not IsDBNull(rs.Fields("baldrval").Value) Then
                    closbal2 = closbal2 + rs.Fields("baldrval").Value
                End If
                If Not IsDBNull(rs.Fields("baldrval1").Value) Then
                    closbal2 = closbal2 + rs.Fields("baldrval1").Value
                End If


                If Not IsDBNull(rs.Fields("v7").Value) Then
                    closbal3 = closbal3 + rs.Fields("v7").Value
                End If
                If Not IsDBNull(rs.Fields("balcrval").Value) Then
                    closbal3 = closbal3 + rs.Fields("balcrval").Value
                End If
                If Not IsDBNull(rs.Fields("balcrval1").Value) Then
                    closbal3 = closbal3 + rs.Fields("balcrval1").Value
                End If


                gtotalbalclose = closbal1 + closbal2 + closbal3

                ChkID = False
                If ReportFilters.Item(7) = "Y" Then ChkID = True Else If Not (closbal1 = 0) Or Not (closbal2 = 0) Or Not (closbal3 = 0) Then ChkID = True

                If ChkID = True Then

                    ' Four spaces of indent mark a depth-2 group.
                    mArray(0) = "    " & rs.Fields("grpName").Value
                    If ReportFilters.Item(5) = "Y" Then
                        If closbal1 < 0 Then mArray(1) = NumberToWords.FormatAmount(closbal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If closbal1 > 0 Then mArray(2) = NumberToWords.FormatAmount(closbal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(3) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(4) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If gtotalbalclose < 0 Then mArray(5) = NumberToWords.FormatAmount(gtotalbalclose * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If gtotalbalclose > 0 Then mArray(6) = NumberToWords.FormatAmount(gtotalbalclose, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        mArray(1) = FormatBalance(closbal1, Label11)
                        mArray(2) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(3) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        mArray(4) = FormatBalance(gtotalbalclose, Label11)
                    End If


                    List_EntryItems(MastList, mArray, 0, 1, 1, 1, CLng(rs.Fields("code").Value))
                    Dim lvi As New ListViewItem(mArray)

                    MastList.Items.Add(lvi)
                End If

            End If

            ' The account query for the group runs for every group row, even when the group's
            ' summary row was hidden. It uses the same four branches as the second pass, but also
            ' returns code, name and ReportFilters(4) as pname. pname is spliced into the SQL as a
            ' column expression.
            sqlstr = " select * from ("

            If Editstring = True Then

                sqlstr = sqlstr & " select v12,code," & ReportFilters.Item(4) & " as  pname,name"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Dateds & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as bal"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 < 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as debit"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 > 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & ")"

            End If
            If ExpDet = True Then

                sqlstr = sqlstr & " select v12,code," & ReportFilters.Item(4) & " as  pname,name"
                sqlstr = sqlstr & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Datedop & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as bal "

                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 < 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as debit"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 > 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & ")"

            End If

            If BankMasterCode = True Then


                sqlstr = sqlstr & " select v12,code," & ReportFilters.Item(4) & " as  pname,name"
                sqlstr = sqlstr & ",(select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & Datedop & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as bal "

                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 < 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as debit"
                sqlstr = sqlstr & " , (select sum(v8) from tran2  where v8 > 0 and tran2.mastercode1=master1.code " & Dated & "  and trantype = 0 "
                sqlstr = sqlstr & " " & Add10 & "  group by  mastercode1 ) as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & ")"

            End If

            ' As before, this branch takes the latest ClosingStockValuenew amount before
            ' books-from as the opening, with debit and credit of zero.
            If CalledFromDebtorsReport = True Then


                sqlstr = sqlstr & " select "
                If GetBooksFromDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    sqlstr = sqlstr & "  v12,code," & ReportFilters.Item(4) & " as  pname,name "
                Else
                    sqlstr = sqlstr & " 0 as v12,code," & ReportFilters.Item(4) & " as  pname,name "
                End If

                sqlstr = sqlstr & " ,(select top 1 amount from ClosingStockValuenew  where "
                sqlstr = sqlstr & "  dated < " & SqlFormatter.FormatDateLiteral(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                sqlstr = sqlstr & " and mastercode=master1.code  order by dated desc) as bal "

                sqlstr = sqlstr & " , 0 as debit"
                sqlstr = sqlstr & " , 0 as credit"
                sqlstr = sqlstr & " from master1 where mastertype=2 and parentgrp in (" & rs.Fields("code").Value & " ) "


            End If

            ' Accounts come out ordered by the pname expression from ReportFilters(4).
            sqlstr = sqlstr & " ) as v order by pname"
            rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            closbal1 = 0
            While Not rs1.EOF
                mArray(0) = ""
                mArray(1) = ""
                mArray(2) = ""
                mArray(3) = ""
                mArray(4) = ""
                mArray(5) = ""
                mArray(6) = ""
                mArray(7) = ""
                ' Each account starts from zero, because accounts have no roll-up.
                closbal1 = 0
                closbal2 = 0
                closbal3 = 0
                gtotalbalclose = 0
                If Not IsDBNull(rs1.Fields("bal").Value) Then
                    closbal1 = closbal1 + NumberToWords.FormatAmount(rs1.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If


                closbal1 = closbal1 + rs1.Fields("v12").Value
                If Not IsDBNull(rs1.Fields("debit").Value) Then
                    closbal2 = closbal2 + NumberToWords.FormatAmount(rs1.Fields("debit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                If Not IsDBNull(rs1.Fields("credit").Value) Then
                    closbal3 = closbal3 + NumberToWords.FormatAmount(rs1.Fields("credit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                ' An account's closing is its opening plus its signed period movement, the same as
                ' for groups.
                gtotalbalclose = closbal1 + closbal2 + closbal3

                ChkID = False
                ' Accounts have their own filter. When ReportFilters(6) is "Y", every account is
                ' shown; otherwise only accounts with a non-zero opening, debit or credit appear.
                If ReportFilters.Item(6) = "Y" Then ChkID = True Else If Not (closbal1 = 0) Or Not (closbal2 = 0) Or Not (closbal3 = 0) Then ChkID = True
                If ChkID = True Then
                    ' Five spaces of indent set account rows apart from depth-2 groups.
                    mArray(0) = "     " & rs1.Fields("Name").Value

                    ' Footer totals come only from account rows, so group rows, which already
                    ' include their accounts, are not counted twice. In split mode the footer
                    ' slots mirror the columns: 1 and 2 are opening Dr and Cr, 3 is debit, 4 is
                    ' credit, and 5 and 6 are closing Dr and Cr. Each amount is added as a
                    ' positive value.
                    If ReportFilters.Item(5) = "Y" Then

                        ' Each footer slot is a string. A blank slot is first set to 0, and the
                        ' sum is then passed through FormatAmount with 2 decimal places, whatever
                        ' CurrencyDecimalPlace is.
                        If closbal1 < 0 Then
                            mArray(1) = NumberToWords.FormatAmount(closbal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + (CDbl(closbal1 * -1)), 2)
                        End If
                        If closbal1 > 0 Then
                            mArray(2) = NumberToWords.FormatAmount(closbal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + (CDbl(closbal1)), 2)
                        End If
                        mArray(3) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (CDbl(closbal2 * -1)), 2)
                        mArray(4) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + (CDbl(closbal3)), 2)

                        If gtotalbalclose < 0 Then
                            mArray(5) = NumberToWords.FormatAmount(gtotalbalclose * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5)) + (CDbl(gtotalbalclose * -1)), 2)
                        End If
                        If gtotalbalclose > 0 Then
                            mArray(6) = NumberToWords.FormatAmount(gtotalbalclose, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(6)) + (CDbl(gtotalbalclose)), 2)
                        End If
                    Else
                        ' In single-column mode, slot 1 collects the signed opening, slot 2 the
                        ' negated debit, slot 3 the credit and slot 4 the signed closing. Slots 1
                        ' and 4 stay plain numbers until the end of the method.
                        mArray(1) = FormatBalance(closbal1, Label11)
                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(1)) + (CDbl(closbal1)), 2)

                        mArray(2) = NumberToWords.FormatAmount(closbal2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + (CDbl(closbal2 * -1)), 2)

                        mArray(3) = NumberToWords.FormatAmount(closbal3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                        Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + (CDbl(closbal3)), 2)

                        mArray(4) = FormatBalance(gtotalbalclose, Label11)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4)) + (CDbl(gtotalbalclose)), 2)
                    End If

                    Dim lvi As New ListViewItem(mArray)
                    ' Account rows are chocolate. Their Tag is a semicolon-separated string that
                    ' starts with Rep5026 and holds the account name, the From and To dates,
                    ' ReportFilters(4), the text "Single Account (Auto)", "All Entries" and fixed
                    ' "N" values.
                    lvi.ForeColor = Color.Chocolate

                    lvi.Tag = "Rep5026;" & rs1.Fields("Name").Value & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    MastList.Items.Add(lvi)

                End If
                rs1.MoveNext()
            End While


            rs.MoveNext()
        End While
        ' Only when ReportFilters(5) is exactly "N" are footer slots 1 and 4 turned into balance
        ' text by FormatBalance. A value other than "Y" or "N" lays rows out in single-column form
        ' but leaves these footers as plain numbers.
        If ReportFilters.Item(5) = "N" Then
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
            Throw_Total_Footer(1) = FormatBalance(CDbl(Throw_Total_Footer(1)), Label11)
            Throw_Total_Footer(4) = FormatBalance(CDbl(Throw_Total_Footer(4)), Label11)
        End If
        MastList.EndUpdate()
        ' The closing steps set the same two ReportState flags and hide the progress bar, as the
        ' early return at the top does.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
