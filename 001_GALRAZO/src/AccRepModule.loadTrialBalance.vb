' Builds a trial balance into a ListView, one row per account, from a single SQL query made of
' four UNION ALL blocks. The blocks cover disjoint sets of parent groups: accounts outside all
' eight getpid groups, accounts in the six groups of TL_Pid, party-group accounts, and item-group
' accounts whose balance comes from ClosingStockValuenew. Each row's opening and balance are
' summed. A negative sum goes to the Debit column and a positive one to the Credit column, with
' running totals kept in Throw_Total_Footer and the signed net shown as the trial difference. With
' ReportFilters(11) = "Y", each account may be followed by red detail rows from a second query.
' ReportReload and the RefreshReport checkbox together decide whether a call rebuilds the list at
' all.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class AccRepModule
    Public Sub loadTrialBalance(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        Dim DT_F As String

        Dim part_acc_cd As String
        Dim Vouc_Cond As String
        Dim ListArr() As String
        Dim str_Mast As String

        Dim Prev_Amt As Double

        Dim Liab_Pid As String
        Dim Asset_Pid As String
        Dim Assets_Pid As String
        Dim Income_Pid As String
        Dim Expense_Pid As String
        Dim Purchase_Pid As String
        Dim Party_Pid As String

        Dim TL_Pid As String

        Dim Chk_Cond_Date As String

        Dim LI As System.Windows.Forms.ListViewItem

        Dim Header As Boolean

        Dim cnewrec As ADODB.Recordset
        Dim RS_NewTrail As ADODB.Recordset
        Dim sql_q As String
        Dim i As Integer
        Dim ClosStockAmt As Double
        Dim Comp_Date As String
        Dim SQL_Acc_Names As String
        Dim ItemPid As String

        ' ReportReload is set True on the first full run, so while RefreshReport stays checked
        ' every later call skips the rebuild. It only sets both ReportOptions flags, hides the
        ' progress bar and leaves the list as it was.
        If RefreshReport.Checked And ReportReload Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Trial Balances Only"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Header and footer labels and the footer array are handed over here, before any totals
        ' are added into Throw_Total_Footer in the row loop.
        initHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Account", 470)
        ' The optional Parent Group column shifts both amount columns right by one. The loop below
        ' shifts its index i the same way, so Throw_Total_Footer(i) always lines up with the
        ' column it totals.
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Parent Group", 340)
        End If
        MastList.Columns.Add("Debit Bal.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Bal.", 150, HorizontalAlignment.Right)

        SetColumnsTextAlignmentBasedOnFormatType(MastList)


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' ListArr has eight slots (0 to 7). Only slots 0 to 5 are cleared per row; the rest stay
        ' empty cells.
        ReDim ListArr(7)

        setheaderdetailsSavedBalFormat("BalancesOnly", MastList)

        ' DT_F is the day before the report date. It becomes the end date in the drill-down tag
        ' for Opening Balance reports, matching the strict "<" date test used for that mode below.
        DT_F = Format(DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, (ReportFilters.Item(3))), "dd-MM-yyyy")

        Vouc_Cond = " and Vchtype not in (" & enumVoucherType.PCash & "," & enumVoucherType.RCash & "," & enumVoucherType.DC & ",36 "

        If InventorySettings.AccountingPureInventoryVch Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                Vouc_Cond = Vouc_Cond & "," & enumVoucherType.MaterialI
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                Vouc_Cond = Vouc_Cond & "," & enumVoucherType.MaterialR
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                Vouc_Cond = Vouc_Cond & "," & enumVoucherType.Trans
            End If
        Else
            Vouc_Cond = Vouc_Cond & "," & enumVoucherType.MaterialI & "," & enumVoucherType.MaterialR & "," & enumVoucherType.Trans

        End If
        Vouc_Cond = Vouc_Cond & " ) "


        Asset_Pid = "" & getpid(122) & ""
        Liab_Pid = "" & getpid(123) & ""

        Assets_Pid = "" & getpid(124) & ""
        Income_Pid = "" & getpid(126) & ""
        Expense_Pid = "" & getpid(125) & ""
        Purchase_Pid = "" & getpid(127) & ""
        ItemPid = "" & getpid(115) & ""
        Party_Pid = "" & getpid(108) & ""


        part_acc_cd = ""
        ' No separator is put between the pieces, so any delimiting the IN list needs must come
        ' from the getpid results themselves. The trailing -1 keeps the list valid even when every
        ' piece is empty.
        part_acc_cd = part_acc_cd & "" & Asset_Pid & "" & Liab_Pid & "" & Assets_Pid & "" & Income_Pid & "" & Expense_Pid & "" & Purchase_Pid & "" & ItemPid & "" & Party_Pid & "-1"

        TL_Pid = ""
        ' TL_Pid is part_acc_cd without ItemPid and Party_Pid. The party and item groups therefore
        ' get their own blocks, and the first block's NOT IN list covers all eight groups.
        TL_Pid = TL_Pid & "" & Asset_Pid & "" & Liab_Pid & "" & Assets_Pid & "" & Income_Pid & "" & Expense_Pid & "" & Purchase_Pid & "-1"

        Chk_Cond_Date = " "

        ' Opening Balance excludes transactions dated on the report date ("<"); any other choice
        ' includes them ("<=").
        If ReportFilters.Item(9) = "Opening Balance" Then
            Chk_Cond_Date = " and dated < " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False)
        Else
            Chk_Cond_Date = " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False)
        End If


        Dim Tlamt_cond As String = ""

        ' Tlamt_cond pins the closing stock lookup to the day before the books-from date.
        Tlamt_cond = " and dated = " & FormatDateLiteral(DateAdd("d", -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) & " "

        str_Mast = ""
        ' Any scope value not matched here, such as "ALL", leaves str_Mast empty, so no account
        ' filter is added to any block.
        If ReportFilters.Item(0) = "ONE" Then
            str_Mast = " and code =   " & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & " "
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            SQL_Acc_Names = GetSubGroupCodes(ReportFilters.Item(1), False)
            str_Mast = " and parentgrp in (" & SQL_Acc_Names & "-1)"

        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            str_Mast = " and code in (" & ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            str_Mast = " and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & ")"
        End If

        ' ReportFilters(4) is spliced in as a column name of master1, and its value is what
        ' appears as PartyName. The correlated subquery gives the parent group's name for the
        ' optional column.
        sql_q = "   SELECT   vv.opening  as TrailTotal,vv.bal as TrailTotal2, vv.pcode1,mm1.code,mm1." & ReportFilters.Item(4) & " as PartyName,mm1.name as pname,(Select name from master1 where code = mm1.parentgrp) as ParentGrpName FROM "
        sql_q = sql_q & "("
        sql_q = sql_q & " SELECT SUM(opening1) AS opening, SUM(bal1) AS bal, pcode1"
        sql_q = sql_q & " FROM ("
        ' Block one adds each account's master1.v12 as opening to its summed tran2.v8, with no
        ' lower date bound. Only the date cutoff in Chk_Cond_Date limits the transactions.
        sql_q = sql_q & "    SELECT m.v12 AS opening1, m.code AS pcode1, 0 AS bal1 "
        sql_q = sql_q & "   FROM master1 as m   left join master2 on  master2.code = m.code "
        sql_q = sql_q & "   WHERE m.mastertype = 2" & str_Mast
        sql_q = sql_q & "  AND m.parentgrp NOT IN (" & part_acc_cd & ")  "
        ' Because this WHERE tests a column of the left-joined master2, accounts with no master2
        ' row drop out (NULL is not 0). Accounts with v16 = 1 reappear only as detail rows under
        ' their v17 account.
        sql_q = sql_q & "  and master2.v16 = 0 "
        ' The same 117/116 exclusions are added to both halves of every block so the opening side
        ' and the transaction side cover the same accounts.
        If AccountSettings.CreditBalUnderCrGrp = True AndAlso ReportFilters.Item(7) = "N" Then
            sql_q = sql_q & " and parentgrp not in(117)"
        End If

        If AccountSettings.DebitBalUnderDrGrp = True AndAlso ReportFilters.Item(8) = "N" Then
            sql_q = sql_q & " and parentgrp not in(116)"
        End If

        sql_q = sql_q & "   GROUP BY m.code, m.v12"
        sql_q = sql_q & "  UNION ALL"
        sql_q = sql_q & "   SELECT 0 AS opening, mastercode1 AS pcode1, SUM(v8) AS bal1 "
        sql_q = sql_q & "   FROM tran2 AS mo "
        sql_q = sql_q & "   WHERE trantype = 0"
        sql_q = sql_q & "   " & Chk_Cond_Date
        ' Rows whose t3 is 'PDC' are left out of every balance; a NULL t3 is kept explicitly,
        ' since NOT LIKE alone would drop it.
        sql_q = sql_q & "  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)  "
        sql_q = sql_q & " AND mastercode1 IN ("
        sql_q = sql_q & "      SELECT code FROM master1 "
        sql_q = sql_q & " WHERE mastertype = 2" & str_Mast
        sql_q = sql_q & "     AND parentgrp NOT IN (" & part_acc_cd & ")"

        If AccountSettings.CreditBalUnderCrGrp = True AndAlso ReportFilters.Item(7) = "N" Then
            sql_q = sql_q & " and parentgrp not in(117)"
        End If

        If AccountSettings.DebitBalUnderDrGrp = True AndAlso ReportFilters.Item(8) = "N" Then
            sql_q = sql_q & " and parentgrp not in(116)"
        End If

        sql_q = sql_q & "  )"
        sql_q = sql_q & "   GROUP BY mastercode1"
        sql_q = sql_q & "  ) AS vv1"
        sql_q = sql_q & "  GROUP BY pcode1"

        sql_q = sql_q & "     UNION ALL"
        sql_q = sql_q & " SELECT SUM(opening1) AS opening, SUM(bal1) AS bal, pcode1 "
        sql_q = sql_q & "  FROM ("
        sql_q = sql_q & "  SELECT v12 AS opening1, code AS pcode1, 0 AS bal1"
        sql_q = sql_q & "  FROM master1"
        sql_q = sql_q & "   WHERE mastertype = 2" & str_Mast
        sql_q = sql_q & "   AND parentgrp IN (" & TL_Pid & ") "

        If AccountSettings.CreditBalUnderCrGrp = True AndAlso ReportFilters.Item(7) = "N" Then
            sql_q = sql_q & " and parentgrp not in(117)"
        End If

        If AccountSettings.DebitBalUnderDrGrp = True AndAlso ReportFilters.Item(8) = "N" Then
            sql_q = sql_q & " and parentgrp not in(116)"
        End If

        sql_q = sql_q & "   GROUP BY code, v12"
        sql_q = sql_q & "   UNION ALL"
        sql_q = sql_q & "  SELECT 0 AS opening, mastercode1 AS pcode1, SUM(v8) AS bal1"
        sql_q = sql_q & "  FROM tran2 AS mo "
        sql_q = sql_q & "  WHERE trantype = 0"
        ' Unlike block one, this block and the party block count transactions only from the
        ' books-from date onward.
        sql_q = sql_q & "  AND dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & " " & Chk_Cond_Date
        sql_q = sql_q & "  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)  "
        sql_q = sql_q & "  AND mastercode1 IN ("
        sql_q = sql_q & "    SELECT code FROM master1"
        sql_q = sql_q & " WHERE mastertype = 2" & str_Mast
        sql_q = sql_q & "     AND parentgrp IN (" & TL_Pid & ")"
        If AccountSettings.CreditBalUnderCrGrp = True AndAlso ReportFilters.Item(7) = "N" Then
            sql_q = sql_q & " and parentgrp not in(117)"
        End If

        If AccountSettings.DebitBalUnderDrGrp = True AndAlso ReportFilters.Item(8) = "N" Then
            sql_q = sql_q & " and parentgrp not in(116)"
        End If


        sql_q = sql_q & "   )"
        sql_q = sql_q & "  GROUP BY mastercode1"
        sql_q = sql_q & "  ) AS vv2"
        sql_q = sql_q & " GROUP BY pcode1"

        sql_q = sql_q & "   UNION ALL"
        sql_q = sql_q & " SELECT SUM(opening1) AS opening, SUM(bal1) AS bal, pcode1"
        sql_q = sql_q & "  FROM ("
        ' Party accounts take their v12 opening only when the books-from date equals the year
        ' start text; otherwise their opening is 0 and only transactions count.
        If ReportOptions.Comp_BooksFrom_Roman = GetYearStartDateText() Then
            sql_q = sql_q & "   SELECT v12 AS opening1,code AS pcode1,   0 AS bal1"
        Else
            sql_q = sql_q & "   SELECT 0 AS opening1,code AS pcode1,   0 AS bal1"
        End If

        sql_q = sql_q & "   FROM master1"
        sql_q = sql_q & "   WHERE mastertype = 2" & str_Mast
        sql_q = sql_q & "  AND parentgrp IN (" & Party_Pid & " -1) "

        sql_q = sql_q & "    GROUP BY code, v12"
        sql_q = sql_q & "    UNION ALL"
        sql_q = sql_q & "  SELECT 0 AS opening, mastercode1 AS pcode1, SUM(v8) AS bal1"
        sql_q = sql_q & "  FROM tran2 AS mo "
        sql_q = sql_q & "  WHERE trantype = 0"
        sql_q = sql_q & " AND dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & " " & Chk_Cond_Date
        sql_q = sql_q & "  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)  "
        sql_q = sql_q & "  AND mastercode1 IN ("
        sql_q = sql_q & "      SELECT code FROM master1 "
        sql_q = sql_q & " WHERE mastertype = 2" & str_Mast
        sql_q = sql_q & "     AND parentgrp IN (" & Party_Pid & " -1)"
        sql_q = sql_q & "   )"
        sql_q = sql_q & "   GROUP BY mastercode1"
        sql_q = sql_q & "  ) AS vv3 "
        sql_q = sql_q & "  GROUP BY pcode1"


        sql_q = sql_q & "     UNION ALL"
        sql_q = sql_q & " select opening,bal,pcode1 from ( SELECT "
        If GetYearStartDateText() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
            sql_q = sql_q & "  0 AS opening, code as Pcode1,"
        Else
            sql_q = sql_q & "  0 AS opening, code as Pcode1,"
        End If

        ' The item-group block carries no opening. Its balance is the latest ClosingStockValuenew
        ' amount for the account on the Tlamt_cond date, or NULL when there is none, which the row
        ' loop treats as 0.
        sql_q = sql_q & "  (SELECT TOP 1 amount FROM ClosingStockValuenew  "
        sql_q = sql_q & "  WHERE   "
        sql_q = sql_q & " mastercode = master1.code  " & Tlamt_cond
        sql_q = sql_q & "  ORDER BY dated DESC) AS bal"
        sql_q = sql_q & "   FROM"
        sql_q = sql_q & "   master1"
        sql_q = sql_q & "   WHERE"
        sql_q = sql_q & "   mastertype = 2" & str_Mast
        sql_q = sql_q & " AND parentgrp IN (" & ItemPid & " -1) ) as vv4 "


        sql_q = sql_q & ") AS vv "
        ' The outer join to master1 supplies the display name, code and parent group for each
        ' pcode1, and the rows come back ordered by account name.
        sql_q = sql_q & "left join master1 as mm1 on mm1.code = vv.pcode1  order by   mm1.name"

        RS_NewTrail = New ADODB.Recordset
        cnewrec = New ADODB.Recordset
        cnewrec = QueryExecutor.RunSqlQueryReturn(sql_q, 1)

        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header2.Text = "Report Date As On : " & Date2Sitdet(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If

        If ReportFilters.Item(9) = "Opening Balance" Then
            Lbl_Header4.Text = "Balance To Be Shown  :  Opening Bal."
        Else
            Lbl_Header4.Text = "Balance To Be Shown  :  Closing Bal."
        End If

        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header5.Text = "AccountName : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "ALL" Then

            Lbl_Header5.Text = "AccountName   :  All Account"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header5.Text = "AccountGroup Name  : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header5.Text = "AccountName   :  All Selected"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header5.Text = "AccountCategory  : " & ReportFilters.Item(2)
        End If
        ' ProgressCounter starts at 1 and is read before it is incremented. With 4 rows the bar
        ' shows 25, 50, 75 and then 100 on the last row.
        ProgressCounter = 1

        i = 0
        Header = False
        Prev_Amt = 0

        ' When the report date equals the books-from date, the drill-down start date moves back
        ' one year. Otherwise it is the books-from date.
        If ReportOptions.Comp_BooksFrom_Roman = CDate(ReportFilters.Item(3)) Then
            Comp_Date = Format(DateAdd(DateInterval.Year, -1, ReportOptions.Comp_BooksFrom_Roman), "dd-MM-yyyy")
        Else
            Comp_Date = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy")
        End If

        ' EndUpdate is called both on the abort path and after the loop, so the list is never left
        ' in update mode.
        MastList.BeginUpdate()

        ' With no rows, the difference label is not set, but ShowFooterTotal and the final flag
        ' settings still run.
        If cnewrec.RecordCount > 0 Then
            Do While Not cnewrec.EOF

                ' On abort, the footer difference and ShowFooterTotal are skipped and the rows
                ' already added stay in the list.
                If ReportOptions.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    cnewrec.Close()
                    Exit Sub

                End If

                PrgressBar.Value = (ProgressCounter / cnewrec.RecordCount * 100)

                ProgressCounter = ProgressCounter + 1
                ' Opening and balance are summed with NULL taken as 0. For example, TrailTotal
                ' -500 and TrailTotal2 200 give -300, which is shown as 300 in the Debit column.
                ClosStockAmt = 0
                If Not IsDBNull(cnewrec.Fields("TrailTotal").Value) Then
                    ClosStockAmt = ClosStockAmt + cnewrec.Fields("TrailTotal").Value
                End If
                If Not IsDBNull(cnewrec.Fields("TrailTotal2").Value) Then
                    ClosStockAmt = ClosStockAmt + cnewrec.Fields("TrailTotal2").Value
                End If

                ListArr(0) = ""
                ListArr(1) = ""
                ListArr(2) = ""
                ListArr(3) = ""
                ListArr(4) = ""
                ListArr(5) = ""

                Header = False
                ' A row is shown when ReportFilters(5) is "Y" or when its amount is nonzero. A
                ' shown zero-amount row fills neither amount column, so both keep the "" set
                ' above.
                If ReportFilters.Item(5) = "Y" Then
                    Header = True
                ElseIf ClosStockAmt <> 0 Then
                    Header = True
                Else
                    Header = False
                End If

                i = 0
                If Header = True Then
                    ListArr(i) = cnewrec.Fields("PartyName").Value
                    i = i + 1

                    If ReportFilters.Item(6) = "Y" Then
                        ListArr(i) = cnewrec.Fields("ParentGrpName").Value
                        i = i + 1
                    End If


                    ' Negative sums are printed unsigned in the first amount column and positive
                    ' ones in the second, with the other cell left blank. A blank footer cell is
                    ' first set to 0 so the addition works on a number.
                    If ClosStockAmt < 0 Then

                        ListArr(i) = FormatAmount((CDbl(ClosStockAmt) * -1), DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        ' The footer total is stored back as formatted text and converted again on
                        ' the next addition, which relies on Option Strict Off.
                        Throw_Total_Footer(i) = FormatAmount((Throw_Total_Footer(i) + (CDbl(ClosStockAmt) * -1)), DefaultInfoSettings.CurrencyDecimalPlace)

                        i = i + 1
                        ListArr(i) = ""
                        i = i + 1


                    ElseIf ClosStockAmt > 0 Then
                        ListArr(i) = ""
                        i = i + 1
                        ListArr(i) = FormatAmount((ClosStockAmt), DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If

                        Throw_Total_Footer(i) = FormatAmount((Throw_Total_Footer(i) + ClosStockAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                        i = i + 1

                    End If

                    AddRowToList(MastList, ListArr, 0, 1, 1, 1, (cnewrec.Fields("code").Value))


                    ' Prev_Amt keeps the signed sum, debits negative and credits positive, so a
                    ' nonzero result is the amount by which the trial does not balance. It must be
                    ' added here, because the detail block below overwrites ClosStockAmt.
                    Prev_Amt = Prev_Amt + ClosStockAmt

                    LI = New ListViewItem(ListArr)

                    ' The tag is a semicolon-separated drill-down string: the account name, a
                    ' start date (Comp_Date), an end date, fixed values, and filters 7, 8 and 10.
                    ' The end date is DT_F for opening balances and the report date otherwise, in
                    ' step with the date test used in the query.
                    If ReportFilters.Item(9) = "Opening Balance" Then

                        LI.Tag = "Rep5026;" & cnewrec.Fields("pname").Value & ";" & Comp_Date & ";" & DT_F & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(10) & ";" & "N;"

                    Else
                        LI.Tag = "Rep5026;" & cnewrec.Fields("pname").Value & ";" & Comp_Date & ";" & ReportFilters.Item(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(10) & ";" & "N;"

                    End If

                    MastList.Items.Add(LI)


                    ' Detail rows for the current account come from two sources. One is accounts
                    ' whose master2 has v16 = 1 and v17 equal to this account's code. The other is
                    ' this account's tran2 rows grouped by a different v24.
                    If ReportFilters.Item(11) = "Y" Then

                        ListArr(0) = ""
                        ListArr(1) = ""
                        ListArr(2) = ""
                        ListArr(3) = ""
                        ListArr(4) = ""
                        ListArr(5) = ""


                        sql_q = "   SELECT   vv.opening  as TrailTotal,vv.bal as TrailTotal2, vv.pcode1,mm1.code,mm1." & ReportFilters.Item(4) & " as PartyName,mm1.name as pname,(Select name from master1 where code = mm1.parentgrp) as ParentGrpName FROM "
                        sql_q = sql_q & "("
                        sql_q = sql_q & " SELECT SUM(opening1) AS opening, SUM(bal1) AS bal, pcode1"
                        sql_q = sql_q & " FROM ("
                        sql_q = sql_q & "    SELECT m.v12 AS opening1, m.code AS pcode1, 0 AS bal1 "
                        sql_q = sql_q & "   FROM master1 as m   left join master2 on  master2.code = m.code "
                        sql_q = sql_q & "   WHERE m.mastertype = 2" & str_Mast
                        sql_q = sql_q & "  AND m.parentgrp NOT IN (" & part_acc_cd & ")  "

                        sql_q = sql_q & "  and master2.v16 = 1 and master2.v17 = " & cnewrec.Fields("pcode1").Value

                        If AccountSettings.CreditBalUnderCrGrp = True AndAlso ReportFilters.Item(7) = "N" Then
                            sql_q = sql_q & " and parentgrp not in(117)"
                        End If

                        If AccountSettings.DebitBalUnderDrGrp = True AndAlso ReportFilters.Item(8) = "N" Then
                            sql_q = sql_q & " and parentgrp not in(116)"
                        End If

                        sql_q = sql_q & "   GROUP BY m.code, m.v12"
                        sql_q = sql_q & "  UNION ALL"
                        sql_q = sql_q & "   SELECT 0 AS opening, mo.v24 AS pcode1, SUM(v8) AS bal1 "
                        sql_q = sql_q & "   FROM tran2 AS mo "
                        ' The current row's pcode1 is written straight into the SQL as a number,
                        ' both to exclude v24 equal to the account itself and to select its
                        ' transactions.
                        sql_q = sql_q & "   WHERE trantype = 0 and mo.v24 <> " & cnewrec.Fields("pcode1").Value & " and mo.mastercode1 =  " & cnewrec.Fields("pcode1").Value
                        sql_q = sql_q & "   " & Chk_Cond_Date
                        sql_q = sql_q & "  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)  "
                        sql_q = sql_q & " AND mastercode1 IN ("
                        sql_q = sql_q & "      SELECT code FROM master1 "
                        sql_q = sql_q & " WHERE mastertype = 2" & str_Mast
                        sql_q = sql_q & "     AND parentgrp NOT IN (" & part_acc_cd & ")"


                        If AccountSettings.CreditBalUnderCrGrp = True AndAlso ReportFilters.Item(7) = "N" Then
                            sql_q = sql_q & " and parentgrp not in(117)"
                        End If

                        If AccountSettings.DebitBalUnderDrGrp = True AndAlso ReportFilters.Item(8) = "N" Then
                            sql_q = sql_q & " and parentgrp not in(116)"
                        End If

                        sql_q = sql_q & "  )"

                        sql_q = sql_q & "   GROUP BY v24"
                        sql_q = sql_q & "  ) AS vv1"

                        sql_q = sql_q & "  GROUP BY pcode1"
                        sql_q = sql_q & ") AS vv "
                        sql_q = sql_q & "left join master1 as mm1 on mm1.code = vv.pcode1  order by   mm1.name"


                        RS_NewTrail = QueryExecutor.RunSqlQueryReturn(sql_q, 1)
                        If RS_NewTrail.RecordCount > 0 Then
                            Do While Not RS_NewTrail.EOF
                                ClosStockAmt = 0
                                ListArr(0) = ""
                                If Not IsDBNull(RS_NewTrail.Fields("TrailTotal").Value) Then
                                    ClosStockAmt = ClosStockAmt + RS_NewTrail.Fields("TrailTotal").Value
                                End If
                                If Not IsDBNull(RS_NewTrail.Fields("TrailTotal2").Value) Then
                                    ClosStockAmt = ClosStockAmt + RS_NewTrail.Fields("TrailTotal2").Value
                                End If

                                ' A detail row puts "name : amount" in the first cell only, with
                                ' the sign dropped. It adds nothing to footer totals or Prev_Amt.
                                If ClosStockAmt < 0 Then

                                    ListArr(0) = RS_NewTrail.Fields("PartyName").Value & " : " & FormatAmount((CDbl(ClosStockAmt) * -1), DefaultInfoSettings.CurrencyDecimalPlace)

                                ElseIf ClosStockAmt > 0 Then
                                    ListArr(0) = RS_NewTrail.Fields("PartyName").Value & " : " & FormatAmount((ClosStockAmt), DefaultInfoSettings.CurrencyDecimalPlace)

                                End If

                                ' A detail entry whose sum is exactly 0 leaves ListArr(0) empty
                                ' and is not added.
                                If ListArr(0) <> "" Then
                                    LI = New ListViewItem(ListArr)
                                    LI.ForeColor = Color.Red
                                    MastList.Items.Add(LI)
                                End If


                                RS_NewTrail.MoveNext()
                            Loop
                        End If

                    End If


                End If
                cnewrec.MoveNext()
            Loop
            ' The check runs on the two-decimal formatted value of Prev_Amt, and the label always
            ' shows the amount without its sign.
            If FormatAmount(Prev_Amt, 2) > 0 Then
                Lbl_Footer2.Text = "Difference In Trial : " & FormatAmount((Prev_Amt), DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                Lbl_Footer2.Text = "Difference In Trial : " & FormatAmount((Prev_Amt * -1), DefaultInfoSettings.CurrencyDecimalPlace)
            End If
        End If
        ' The footer array built up row by row is passed in, and whatever ShowFooterTotal returns
        ' replaces it.
        Throw_Total_Footer = ShowFooterTotal(MastList, Throw_Total_Footer)

        MastList.EndUpdate()


        ' Both ReportOptions flags are set True on every path that reaches the end, the same as in
        ' the early exit at the top.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
