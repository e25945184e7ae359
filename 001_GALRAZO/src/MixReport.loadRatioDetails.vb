' Builds a one-ratio financial report into a ListView, using balances up to the day before the
' date given in the first filter. The method runs a chain of aggregate SQL queries through
' QueryExecutor. Most of them add an opening amount (v12 in master1) to transaction amounts (v8 in
' tran2) for one account group tree, turn NULL sums into zero and most results into absolute
' values. On every rebuild those balances feed fourteen ratios, and the second filter only picks
' which one is written out as a formula line, component lines and a result line. A ByRef
' ReportReload flag and the RefreshReport checkbox decide whether the list is rebuilt, and the
' AppGlobals flags and the progress bar are reset on both paths.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters(0) is the date filter passed to GetFilterDate, and ReportFilters(1) is the
    ''' ratio name matched against the literals near the end. ReportReload is ByRef, so the value
    ''' set here is seen by the caller on its next call. Lbl_Header2 receives the cut-off text and
    ''' LableHading the report title.
    ''' </summary>
    Public Sub loadRatioDetails(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Sixteen slots (upper bound 15), but only index 0 is ever filled, so each ListViewItem
        ' carries its text in the first column and leaves the other slots as Nothing.
        Dim ary(15) As String
        Dim itm As ListViewItem
        Dim CntrMnth As Integer    'No of Days
        Dim NbCon As String 'Condition String
        Dim DateVar As Date
        Dim dAmt As Double
        Dim ClossTrnsBal As Double    'Closing Stock
        Dim lngCnt As Long

        Dim QStr_Stk As String
        Dim rs_Stk As Recordset

        Dim oprs As String
        Dim rsopr As Recordset
        Dim qty As Double
        Dim ITrnsStk As Double    'Current Assets

        Dim QStr_Lib As String
        Dim rs_Lib As Recordset
        Dim PrYrStk As Double   'Current Liabilities

        Dim CurRatio As Double
        Dim QckRatio As Double

        Dim stchngsql As String
        Dim rsstchng As Recordset
        Dim AvrgCollPer As Double
        Dim DrBalSDS As Double   'Sundry Debtors Value
        Dim Sales As Double    'Nett Sales
        Dim InvTurnRatio As Double
        Dim RecTurnRatio As Double

        Dim qstr_FA As String
        Dim rs_FA As Recordset
        Dim DrBalFA As Double    'Fixed Assets
        Dim FATurnRatio As Double

        Dim QStr_Inv As String
        Dim rs_Inv As Recordset
        Dim DrBalInv As Double    'Investments
        Dim TATurnRatio As Double

        Dim QStr_Exp As String
        Dim rs_exp As Recordset
        Dim DrBalExp As Double

        Dim qstr As String
        Dim rs As Recordset
        Dim cAmt As Double

        Dim sAmt As Double    'Gross Profit

        Dim QStr_big As String    'Purchase
        Dim rs_big As Recordset
        Dim TrnDrBalLon As Double

        Dim QStr_Sls As String    'Sales
        Dim rs_sls As Recordset
        Dim TtlSDS As Double

        Dim NetProf As Double

        Dim DrBalLonqry As String
        Dim rsDrBalLon As Recordset
        Dim DrBalLon As Double    'Loans

        Dim qstr_cap As String
        Dim rs_Cap As Recordset
        Dim CapAmt As Double    'Capital

        Dim TotDbEq, LoDbEq As Double

        Dim QStr_Inc As String
        Dim rs_Inc As Recordset
        Dim IncAmt As Double    'Income (Direct)

        Dim GPRatio, NPPer, ROI, RoE, RoWC As Double

        ' When the box is checked and an earlier call has already set ReportReload, nothing is
        ' queried or rebuilt: the current rows stay and only the closing flags are applied. For
        ' example, a first call with ReportReload False builds the list and sets it True, and a
        ' second call with the box checked then lands here.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These four statements match the ones after End If, so on this path they run twice in
            ' a row.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building so the caller's flag records that a report is loaded. A later
            ' call with RefreshReport checked then takes the short branch above instead of
            ' re-running every query.
            ReportReload = True
            LableHading.Text = "Ratio Details"
            ' Items and columns are cleared so rows from a previously shown report cannot mix with
            ' the ratio lines added below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            reset_hdr_ftr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' A single wide, right-aligned column holds each formula, amount and result line.
            MastList.Columns.Add("", 1000, HorizontalAlignment.Right)
            MastList.ForeColor = System.Drawing.Color.Blue
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            'Function for Generating Header and Footer Array's
            reset_hdr_ftr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' A new array of the same bounds, so every row below starts from a fresh array whose
            ' slots other than 0 are Nothing.
            ary = New String(15) {}

            'Function for Field Setup
            FieldSetup("loadRatioDetails", MastList)

            CntrMnth = 0
            NbCon = ""

            ' The cut-off is the filter date minus one day, and every query takes rows dated on or
            ' before it. A chosen date therefore acts as the start of that day. For example, a
            ' filter date on the first of a month gives balances at the end of the previous month.
            DateVar = DateAdd(DateInterval.Day, -1, CDate(GetFilterDate(ReportFilters(0))))
            Lbl_Header2.Text = "At the end of " & DateVar
            ' This unformatted condition is replaced by one of the two branches below, so only a
            ' FormatSqlDate result reaches the SQL.
            NbCon = "dated <= " & DateVar

            ' For the alternate company date type the cut-off is first passed through
            ' ConvertCompanyDate, and otherwise the Date value goes straight to FormatSqlDate. The
            ' leading and trailing spaces let NbCon be pasted between "where" and "and" in every
            ' query.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                NbCon = " dated <= " & FormatSqlDate(ConvertCompanyDate(CStr(DateVar)), 0, False) & " "
            Else
                NbCon = " dated <= " & FormatSqlDate((DateVar), 0, False) & " "
            End If

            ' The day count runs from Comp_BooksFrom to the filter date itself, not to the
            ' cut-off: a filter date 365 days after the books start gives 365. A result of 0
            ' switches the expense, income, purchase and sales queries to include master1 opening
            ' amounts, and the value also serves as the day count in the average collection
            ' period.
            CntrMnth = CInt(DateDiff(DateInterval.Day, AppGlobals.Comp_BooksFrom, CDate(GetFilterDate(ReportFilters(0)))))

            dAmt = 0
            ClossTrnsBal = 0
            lngCnt = -1
            ClossTrnsBal = 0

            'Closing Stock
            QStr_Stk = "select sum(amount) as amtnew from closingstockvaluenew as n where "
            ' Grouping by date and sorting newest first puts the total for the latest stock date
            ' on or before the cut-off in the first row. Only that row is read below, so totals
            ' for earlier dates are ignored.
            QStr_Stk = QStr_Stk & NbCon & " group by dated order by dated desc"
            rs_Stk = New Recordset
            rs_Stk = QueryExecutor.RunSqlQueryReturn(QStr_Stk, 1)
            ' With no stock rows, ClossTrnsBal stays 0. A negative total is flipped so stock is
            ' carried as a magnitude, for example -12000 becomes 12000.
            If rs_Stk.RecordCount > 0 Then
                If rs_Stk.Fields("amtnew").Value < 0 Then
                    ClossTrnsBal = rs_Stk.Fields("amtnew").Value * (-1)
                Else
                    ClossTrnsBal = rs_Stk.Fields("amtnew").Value
                End If
            End If

            'Current Assets
            oprs = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(102) & "-1) and m.parentgrp not in(115)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(102) & "-1) and parentgrp not in(115))"
            ' Opnstk is a scalar subquery over master1 that sums v12 for accounts in group tree
            ' 102, excluding parentgrp 115. Trnstk sums v8 of trantype 0 rows up to the cut-off
            ' for the same set of accounts. The outer query returns one row even when no tran2
            ' rows match.
            rsopr = New Recordset
            rsopr = QueryExecutor.RunSqlQueryReturn(oprs, 1)
            qty = 0
            ITrnsStk = 0

            ' SUM gives NULL when nothing matches, so these nested checks treat a NULL part as 0.
            ' For example, Opnstk 5000 with trnstk NULL gives 5000. The same pattern repeats below
            ' for liabilities, debtors, fixed assets, investments, loans, capital and income.
            If rsopr.RecordCount > 0 Then
                If Not IsDBNull(rsopr.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rsopr.Fields("trnstk").Value) Then
                        qty = rsopr.Fields("Opnstk").Value + rsopr.Fields("trnstk").Value
                    Else
                        qty = rsopr.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rsopr.Fields("trnstk").Value) Then
                        qty = 0 + rsopr.Fields("trnstk").Value
                    Else
                        qty = 0
                    End If
                End If
            End If

            ' Closing stock is added on top of the account balances. For example, qty 40000 plus
            ' stock 10000 gives 50000, while qty -60000 plus stock 10000 gives -50000, which the
            ' flip below turns into 50000.
            ITrnsStk = qty + ClossTrnsBal

            If ITrnsStk < 0 Then
                ITrnsStk = ITrnsStk * (-1)
            End If

            'Current Liabilities
            QStr_Lib = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(103) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(103) & "-1))"
            ' Same two-part balance for group tree 103, without the 115 exclusion and without any
            ' stock amount added.
            rs_Lib = New Recordset
            rs_Lib = QueryExecutor.RunSqlQueryReturn(QStr_Lib, 1)
            PrYrStk = 0

            If rs_Lib.RecordCount > 0 Then
                If Not IsDBNull(rs_Lib.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rs_Lib.Fields("trnstk").Value) Then
                        PrYrStk = rs_Lib.Fields("Opnstk").Value + rs_Lib.Fields("trnstk").Value
                    Else
                        PrYrStk = rs_Lib.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rs_Lib.Fields("trnstk").Value) Then
                        PrYrStk = 0 + rs_Lib.Fields("trnstk").Value
                    Else
                        PrYrStk = 0
                    End If
                End If
            End If

            ' Only the magnitude is kept, so the current ratio, quick ratio, debt ratios and
            ' working capital all work with a non-negative liability figure.
            If PrYrStk < 0 Then
                PrYrStk = PrYrStk * (-1)
            End If

            'Current Ratio = Asset/Liabilty
            CurRatio = ITrnsStk / PrYrStk
            ' For example, 50000 / 25000 gives 2. With PrYrStk at 0, Double division yields
            ' Infinity, or NaN when both are 0, instead of raising an error, and that value flows
            ' on to the report.
            If CurRatio < 0 Then
                CurRatio = CurRatio * (-1)
            End If

            'Quick Ratio = (Asset-Stock)/Liabiltity
            QckRatio = (ITrnsStk - ClossTrnsBal) / PrYrStk
            ' ITrnsStk already contains ClossTrnsBal, so subtracting it takes the stock back out.
            ' For example, (50000 - 10000) / 25000 gives 1.6. The flip matters when the account
            ' part was negative: ITrnsStk 5000 with stock 10000 gives -0.2, which is shown as 0.2.
            If QckRatio < 0 Then
                QckRatio = QckRatio * (-1)
            End If

            'Sundry Debtors and Sales
            stchngsql = ""
            ' The salestk subquery includes NbCon, so Sales sums the type-9 vouchers to these
            ' debtor accounts up to the report date, as trnstk does.
            stchngsql = "select sum(v8) as trnstk,(select sum(v8) from tran2 as t where " & NbCon & " and t.trantype=0 and t.vchtype=9 and t.mastercode1 in(select code from master1 where parentgrp in (" & SubGroupLevelCode(116) & "-1))) as salestk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(116) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(116) & "-1))"
            ' DrBalSDS is built from opnstk plus trnstk for group tree 116, while Sales comes from
            ' salestk alone, with no opening amount.
            rsstchng = New Recordset
            rsstchng = QueryExecutor.RunSqlQueryReturn(stchngsql, 1)

            ' These are reset to zero so that a missing row, or NULL sums, leaves the debtor
            ' balance and sales at 0.
            AvrgCollPer = 0
            Sales = 0
            DrBalSDS = 0

            If rsstchng.RecordCount > 0 Then

                If Not IsDBNull(rsstchng.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rsstchng.Fields("trnstk").Value) Then
                        DrBalSDS = rsstchng.Fields("Opnstk").Value + rsstchng.Fields("trnstk").Value
                    Else
                        DrBalSDS = rsstchng.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rsstchng.Fields("trnstk").Value) Then
                        DrBalSDS = 0 + rsstchng.Fields("trnstk").Value
                    Else
                        DrBalSDS = 0
                    End If
                End If

                ' Without any type-9 vouchers, Sales stays 0, and every ratio that divides by
                ' Sales then becomes Infinity or NaN.
                If Not IsDBNull(rsstchng.Fields("salestk").Value) Then
                    Sales = rsstchng.Fields("salestk").Value
                End If
            End If

            'Inventory Turnover Ratio = Sales/Stock
            InvTurnRatio = Sales / ClossTrnsBal
            ' This ratio is computed before Sales is made positive, and the flip here gives the
            ' same magnitude: -120000 / 10000 gives -12, shown as 12. With no closing stock row,
            ' the denominator is 0.
            If InvTurnRatio < 0 Then
                InvTurnRatio = InvTurnRatio * (-1)
            End If

            ' Debtors and Sales become magnitudes here, after the inventory ratio. Every later
            ' use, such as the collection period, the turnover ratios and the profit margins,
            ' therefore sees non-negative Sales.
            If DrBalSDS < 0 Then
                DrBalSDS = DrBalSDS * (-1)
            End If
            If Sales < 0 Then
                Sales = Sales * (-1)
            End If

            'AvrgCollPer = Debtors/Sales * days
            AvrgCollPer = DrBalSDS / Sales * CntrMnth

            ' For example, 50000 / 200000 * 365 = 91.25, which rounds to 91. Math.Round without a
            ' mode rounds halves to even, so 91.5 gives 92 and 92.5 gives 92. The result is whole
            ' days, and the Average Collection Period branch displays it.
            AvrgCollPer = Math.Round(AvrgCollPer)

            RecTurnRatio = 0
            ' For example, 200000 / 50000 gives 4. A zero debtor balance gives Infinity.
            RecTurnRatio = Sales / DrBalSDS
            If RecTurnRatio < 0 Then
                RecTurnRatio = RecTurnRatio * (-1)
            End If

            'Fixed Assets
            qstr_FA = ""
            ' Same two-part balance for group tree 104. It feeds the fixed asset turnover, total
            ' assets, the debt-asset ratio and the return on investment.
            qstr_FA = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(104) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(104) & "-1))"
            rs_FA = New Recordset
            rs_FA = QueryExecutor.RunSqlQueryReturn(qstr_FA, 1)
            DrBalFA = 0
            If rs_FA.RecordCount > 0 Then
                If Not IsDBNull(rs_FA.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rs_FA.Fields("trnstk").Value) Then
                        DrBalFA = rs_FA.Fields("Opnstk").Value + rs_FA.Fields("trnstk").Value
                    Else
                        DrBalFA = rs_FA.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rs_FA.Fields("trnstk").Value) Then
                        DrBalFA = 0 + rs_FA.Fields("trnstk").Value
                    Else
                        DrBalFA = 0
                    End If
                End If
            End If

            If DrBalFA < 0 Then
                DrBalFA = DrBalFA * (-1)
            End If

            ' Uses the already positive Sales, for example 200000 / 100000 gives 2.
            FATurnRatio = Sales / DrBalFA
            If FATurnRatio < 0 Then
                FATurnRatio = FATurnRatio * (-1)
            End If

            'Investments
            QStr_Inv = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(105) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(105) & "-1))"
            ' Same two-part balance for group tree 105. It is used only as part of the total asset
            ' figure.
            rs_Inv = New Recordset
            rs_Inv = QueryExecutor.RunSqlQueryReturn(QStr_Inv, 1)
            DrBalInv = 0
            If rs_Inv.RecordCount > 0 Then
                If Not IsDBNull(rs_Inv.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rs_Inv.Fields("trnstk").Value) Then
                        DrBalInv = rs_Inv.Fields("Opnstk").Value + rs_Inv.Fields("trnstk").Value
                    Else
                        DrBalInv = rs_Inv.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rs_Inv.Fields("trnstk").Value) Then
                        DrBalInv = 0 + rs_Inv.Fields("trnstk").Value
                    Else
                        DrBalInv = 0
                    End If
                End If
            End If

            If DrBalInv < 0 Then
                DrBalInv = DrBalInv * (-1)
            End If

            'Total Asset Turnover = Sales/(Fixed+Current Asset+Investments)
            TATurnRatio = Sales / (DrBalFA + ITrnsStk + DrBalInv)
            ' Total assets are fixed assets plus current assets (which already include closing
            ' stock) plus investments. For example, 200000 / (100000 + 50000 + 50000) gives 1. The
            ' same sum is the denominator of the debt-asset ratio and the return on investment.
            If TATurnRatio < 0 Then
                TATurnRatio = TATurnRatio * (-1)
            End If

            ' Apart from the books start, only voucher sums from tran2 are taken for group trees
            ' 115, 122 and 124. When CntrMnth is 0, each group's master1 v12 total is added as
            ' well. The voucher filter keeps rows whose vchcode belongs to a tran1 voucher whose
            ' v2 points at a master1 record with mastertype 11 and b1 = -1, and unlike the balance
            ' queries it does not filter on trantype.
            If CntrMnth <> 0 Then
                ' UNION ALL stacks one sum per group, and the outer SUM adds them while skipping
                ' NULLs, so a group without rows adds nothing. Only the first select's alias names
                ' the column, so the later parts need no alias.
                QStr_Exp = "Select sum(Opnstk) as dAmt from ( "
                QStr_Exp = QStr_Exp & "select sum(v8) as Opnstk from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(115) & "-1))"
                QStr_Exp &= " union all "
                QStr_Exp = QStr_Exp & "select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(122) & "-1))"
                QStr_Exp &= " union all "
                QStr_Exp = QStr_Exp & "select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(124) & "-1))"
                QStr_Exp &= " ) as v"
            Else
                QStr_Exp = "Select sum(Opnstk) as dAmt from ( "
                ' Each group here is its own derived table that unions the master1 opening sum
                ' with the voucher sum, and its outer SUM adds the two. If every part is NULL,
                ' dAmt is NULL.
                QStr_Exp = QStr_Exp & "select sum(o) as Opnstk from ( select sum(v12) as o from master1 where parentgrp in (" & SubGroupLevelCode(115) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where  parentgrp in (" & SubGroupLevelCode(115) & "-1)))"
                QStr_Exp &= " union all "
                QStr_Exp = QStr_Exp & "select sum(o) as PurcAmt from ( select sum(v12) as o from master1 where parentgrp in (" & SubGroupLevelCode(122) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(122) & "-1)))"
                QStr_Exp &= " union all "
                QStr_Exp = QStr_Exp & "select sum(o) as ExpAmt from ( select sum(v12) as o from master1 where parentgrp in (" & SubGroupLevelCode(124) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(124) & "-1)))"
                QStr_Exp &= " ) as v"
            End If
            rs_exp = New Recordset
            rs_exp = QueryExecutor.RunSqlQueryReturn(QStr_Exp, 1)
            DrBalExp = 0
            ' DrBalExp keeps its sign, unlike the balance-sheet figures, and that sign passes
            ' straight into sAmt.
            If rs_exp.RecordCount > 0 Then
                If Not IsDBNull(rs_exp.Fields("dAmt").Value) Then
                    DrBalExp = rs_exp.Fields("dAmt").Value
                End If
            End If

            ' Same structure as the expense query, for group trees 123 and 126, with the column
            ' named cAmt.
            If CntrMnth <> 0 Then
                qstr = "Select sum(Opnstk) as cAmt from ( "
                qstr = qstr & "select sum(v8) as Opnstk from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(123) & "-1))"
                qstr &= " union all "
                qstr = qstr & "select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(126) & "-1))"
                qstr &= " ) as v"
            Else
                qstr = "Select sum(Opnstk) as cAmt from ( "
                qstr = qstr & "select sum(o) as Opnstk from ( select sum(v12) as o from master1 where parentgrp in (" & SubGroupLevelCode(123) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(123) & "-1)))"
                qstr &= " union all "
                qstr = qstr & "select sum(o) as PurcAmt from ( select sum(v12) as o from master1 where parentgrp in (" & SubGroupLevelCode(126) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(126) & "-1)))"
                qstr &= " ) as v"
            End If
            rs = New Recordset
            rs = QueryExecutor.RunSqlQueryReturn(qstr, 1)
            ' cAmt starts at the closing stock amount, so stock still counts when the query has no
            ' row. It is then added to the signed DrBalExp: for example, DrBalExp -80000 and cAmt
            ' 110000 give sAmt 30000.
            cAmt = ClossTrnsBal
            If rs.RecordCount > 0 Then
                If Not IsDBNull(rs.Fields("cAmt").Value) Then
                    ' Closing stock is always included. The summed query value is added only when
                    ' it is not null.
                    cAmt = ClossTrnsBal + rs.Fields("cAmt").Value
                End If
            End If

            'Gross Profit
            sAmt = DrBalExp + cAmt

            'Purchase + Expenditure
            If CntrMnth <> 0 Then
                ' Group tree 125, with the same voucher filter as above. Unlike the other profit
                ' queries, it also accepts vouchers whose tran1 v2 is 0. The result stays signed.
                QStr_big = "select sum(v8) as PurcAmt from tran2 where " & NbCon & " and (vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) or vchcode in(select vchcode from tran1 as t where t.v2=0)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(125) & "-1))"
            Else
                ' At the books start the master1 v12 total for group tree 125 is added through the
                ' same union-and-sum pattern. The voucher filter here also accepts tran1 v2 = 0.
                QStr_big = "select sum(o) as PurcAmt from ( select sum(v12) as o from master1 where  parentgrp in (" & SubGroupLevelCode(125) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and (vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) or vchcode in(select vchcode from tran1 as t where t.v2=0)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(125) & "-1)))"
            End If
            rs_big = New Recordset
            rs_big = QueryExecutor.RunSqlQueryReturn(QStr_big, 1)
            TrnDrBalLon = 0
            If rs_big.RecordCount > 0 Then
                If Not IsDBNull(rs_big.Fields("PurcAmt").Value) Then
                    TrnDrBalLon = rs_big.Fields("PurcAmt").Value
                End If
            End If

            'Sale + Income (Direct)
            If CntrMnth <> 0 Then
                ' Group tree 127 voucher sum. The else branch adds that group's master1 opening
                ' total. TtlSDS is not made absolute.
                QStr_Sls = "select sum(v8) as saleAmt from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(127) & "-1))"
            Else
                QStr_Sls = "select sum(o) as saleAmt from ( select sum(v12) as o from master1 where  parentgrp in (" & SubGroupLevelCode(127) & "-1) union all select sum(v8) from tran2 where " & NbCon & " and vchcode in(select vchcode from tran1 as t where t.v2 in(select code from master1 as m where m.mastertype=11 and m.b1=-1)) and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(127) & "-1)))"
            End If
            rs_sls = New Recordset
            rs_sls = QueryExecutor.RunSqlQueryReturn(QStr_Sls, 1)
            TtlSDS = 0
            If rs_sls.RecordCount > 0 Then
                If Not IsDBNull(rs_sls.Fields("saleAmt").Value) Then
                    TtlSDS = rs_sls.Fields("saleAmt").Value
                End If
            End If

            'Net Profit
            If sAmt < 0 Then
                ' With a negative sAmt, a negative TtlSDS gives sAmt - TtlSDS - TrnDrBalLon, and
                ' otherwise sAmt + TtlSDS + TrnDrBalLon. For example, sAmt -1000, TtlSDS -500 and
                ' TrnDrBalLon 200 give -1000 - (-300) = -700.
                If TtlSDS < 0 Then
                    NetProf = sAmt - (TtlSDS + TrnDrBalLon)
                Else
                    NetProf = sAmt + (TtlSDS + TrnDrBalLon)
                End If
            Else
                ' With sAmt zero or more, both arms subtract the magnitude of TrnDrBalLon. For
                ' example, sAmt 30000, TtlSDS 5000 and TrnDrBalLon 12000 (or -12000) give 23000.
                ' NetProf is never made absolute, so a negative value reaches the equity
                ' denominators and the displayed Profit & Loss.
                If TrnDrBalLon < 0 Then
                    NetProf = sAmt + TtlSDS + TrnDrBalLon
                Else
                    NetProf = sAmt + TtlSDS - TrnDrBalLon
                End If
            End If

            'Loans
            DrBalLonqry = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(106) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(106) & "-1))"
            ' Same two-part balance for group tree 106. It is made positive only after the capital
            ' query, together with CapAmt.
            rsDrBalLon = New Recordset
            rsDrBalLon = QueryExecutor.RunSqlQueryReturn(DrBalLonqry, 1)
            DrBalLon = 0
            If rsDrBalLon.RecordCount > 0 Then
                If Not IsDBNull(rsDrBalLon.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rsDrBalLon.Fields("trnstk").Value) Then
                        DrBalLon = rsDrBalLon.Fields("Opnstk").Value + rsDrBalLon.Fields("trnstk").Value
                    Else
                        DrBalLon = rsDrBalLon.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rsDrBalLon.Fields("trnstk").Value) Then
                        DrBalLon = 0 + rsDrBalLon.Fields("trnstk").Value
                    Else
                        DrBalLon = 0
                    End If
                End If
            End If

            'Capital Account
            qstr_cap = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(101) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(101) & "-1))"
            ' Same two-part balance for group tree 101. It feeds the debt-equity ratio and the
            ' return on equity.
            rs_Cap = New Recordset
            rs_Cap = QueryExecutor.RunSqlQueryReturn(qstr_cap, 1)
            CapAmt = 0
            If rs_Cap.RecordCount > 0 Then
                If Not IsDBNull(rs_Cap.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rs_Cap.Fields("trnstk").Value) Then
                        CapAmt = rs_Cap.Fields("Opnstk").Value + rs_Cap.Fields("trnstk").Value
                    Else
                        CapAmt = rs_Cap.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rs_Cap.Fields("trnstk").Value) Then
                        CapAmt = 0 + rs_Cap.Fields("trnstk").Value
                    Else
                        CapAmt = 0
                    End If
                End If
            End If

            ' Both are reduced to magnitudes, so only NetProf can lower the equity sum below the
            ' capital amount.
            If CapAmt < 0 Then
                CapAmt = CapAmt * (-1)
            End If
            If DrBalLon < 0 Then
                DrBalLon = DrBalLon * (-1)
            End If

            'Debt-Equity = (Loans + Current Liab.)/(Capital + Profit & Loss)
            TotDbEq = (DrBalLon + PrYrStk) / (CapAmt + NetProf)
            ' For example, (40000 + 25000) / (100000 + 30000) gives 0.5. A negative NetProf
            ' shrinks the denominator, and one that cancels capital exactly gives Infinity.
            If TotDbEq < 0 Then
                TotDbEq = TotDbEq * (-1)
            End If

            'Debt-Asset = (Loans + Current Liab.)/(Fixed+Current Asset+Investments)
            LoDbEq = (DrBalLon + PrYrStk) / (DrBalFA + ITrnsStk + DrBalInv)
            ' Same debt total over total assets. For example, 65000 / 200000 gives 0.325.
            If LoDbEq < 0 Then
                LoDbEq = LoDbEq * (-1)
            End If

            'Income (Direct)
            QStr_Inc = "select sum(v8) as trnstk,(select sum(v12) from master1 as m where m.parentgrp in(" & SubGroupLevelCode(126) & "-1)) as opnstk from tran2 where " & NbCon & " and trantype = 0 and mastercode1 in (select code from master1 where parentgrp in (" & SubGroupLevelCode(126) & "-1))"
            ' Group tree 126 also feeds cAmt above, but here it uses the balance form (trantype 0,
            ' no voucher filter, opening amount included), so the two figures can differ.
            rs_Inc = New Recordset
            rs_Inc = QueryExecutor.RunSqlQueryReturn(QStr_Inc, 1)
            IncAmt = 0
            If rs_Inc.RecordCount > 0 Then
                If Not IsDBNull(rs_Inc.Fields("Opnstk").Value) Then
                    If Not IsDBNull(rs_Inc.Fields("trnstk").Value) Then
                        IncAmt = rs_Inc.Fields("Opnstk").Value + rs_Inc.Fields("trnstk").Value
                    Else
                        IncAmt = rs_Inc.Fields("Opnstk").Value + 0
                    End If
                Else
                    If Not IsDBNull(rs_Inc.Fields("trnstk").Value) Then
                        IncAmt = 0 + rs_Inc.Fields("trnstk").Value
                    Else
                        IncAmt = 0
                    End If
                End If
            End If

            If IncAmt < 0 Then
                IncAmt = IncAmt * (-1)
            End If

            ' The margin stays a fraction and is not multiplied by 100. For example, 30000 /
            ' (200000 + 0) gives 0.15. The gross figure is signed, and only the ratio is flipped.
            GPRatio = sAmt / (Sales + IncAmt)
            If GPRatio < 0 Then
                GPRatio = GPRatio * (-1)
            End If

            ' Uses the same denominator as the gross margin. For example, 23000 / 200000 gives
            ' 0.115.
            NPPer = NetProf / (Sales + IncAmt)
            If NPPer < 0 Then
                NPPer = NPPer * (-1)
            End If

            ' Net profit over total assets. For example, 23000 / 200000 gives 0.115. A loss shows
            ' as a positive ratio after the flip.
            ROI = NetProf / (DrBalFA + ITrnsStk + DrBalInv)
            If ROI < 0 Then
                ROI = ROI * (-1)
            End If

            'RoE = NetProfit/Total Equity (Capital + Profit & Loss)
            RoE = NetProf / (CapAmt + NetProf)
            ' NetProf appears in both the numerator and the denominator. For example, 23000 /
            ' (100000 + 23000) gives about 0.187.
            If RoE < 0 Then
                RoE = RoE * (-1)
            End If

            'RoWC = NetProfit/(Current Asset - Current Liability)
            RoWC = NetProf / (ITrnsStk - PrYrStk)
            ' The denominator is a signed difference: liabilities larger than assets make it
            ' negative, which the flip hides. For example, 23000 / (50000 - 25000) gives 0.92, and
            ' equal assets and liabilities give Infinity.
            If RoWC < 0 Then
                RoWC = RoWC * (-1)
            End If

            ' The name must match one of these literals exactly. Any other value adds no rows,
            ' leaving only the cleared list with its column setup.
            If ReportFilters(1) = "Current Ratio" Then
                ary(0) = "Current Ratio = Current Assets / Current Liabilities"
                ' Every row is a new ListViewItem built from ary. Setting ary(0) to "" between
                ' items produces blank spacer rows, and the same layout repeats in each branch:
                ' formula, spacers, components, spacers, result.
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Assets         =       " & FormatAmt(ITrnsStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Liabilities    =       " & FormatAmt(PrYrStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Ratio = " & FormatAmt(CurRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Quick Ratio" Then
                ary(0) = "Quick Ratio = ( Current Assets - Stock-in-Hand ) / Current Liabilities"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Assets         =       " & FormatAmt(ITrnsStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Stock-in-Hand    =       " & FormatAmt(ClossTrnsBal, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Liabilities = " & FormatAmt(PrYrStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Quick Ratio = " & FormatAmt(QckRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Inventory-Turnover Ratio" Then
                ary(0) = "Inventory Turnover Ratio = Nett Sales / Stock-in-Hand"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales         =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Stock-in-Hand    =       " & FormatAmt(ClossTrnsBal, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Inventory Turnover Ratio = " & FormatAmt(InvTurnRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Average Collection Period" Then
                ary(0) = "Average Collection Period = ( Sundry Debtors / Nett Sales ) * No of Days"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Sundry Debtors        =       " & FormatAmt(DrBalSDS, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales            =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ' Shows the day count from the books start to the filter date, passed through
                ' FormatAmt like the money amounts.
                ary(0) = "No of Days = " & FormatAmt(CntrMnth, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ' This value was already rounded to whole days, so the two decimals shown are zero
                ' when the value is finite.
                ary(0) = "Average Collection Period = " & FormatAmt(AvrgCollPer, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Receivable-Turnover Ratio" Then
                ary(0) = "Receivable-Turnover Ratio = Nett Sales / Sundry Debtors"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales        =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Sundry Debtors            =       " & FormatAmt(DrBalSDS, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Receivable-Turnover Ratio = " & FormatAmt(RecTurnRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Fixed Assets-Turnover Ratio" Then
                ary(0) = "Fixed Asset-Turnover Ratio = Nett Sales / Fixed Asset"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales        =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Fixed Asset            =       " & FormatAmt(DrBalFA, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Fixed Asset-Turnover Ratio = " & FormatAmt(FATurnRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Total Assets-Turnover Ratio" Then
                ary(0) = "Total Asset-Turnover Ratio = Nett Sales/(Fixed Asset+Current Asset+Investments)"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales        =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Fixed Asset            =       " & FormatAmt(DrBalFA, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Asset            =       " & FormatAmt(ITrnsStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Investments            =       " & FormatAmt(DrBalInv, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Total Asset-Turnover Ratio = " & FormatAmt(TATurnRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Debt. Equity Ratio" Then
                ary(0) = "Debt-Equity Ratio = ( Loans + Current Liabilities ) / ( Capital + Profit & Loss )"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Loans         =       " & FormatAmt(DrBalLon, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Liabilities         =       " & FormatAmt(PrYrStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Capital            =       " & FormatAmt(CapAmt, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ' NetProf is displayed signed, because only the derived ratios are flipped.
                ary(0) = "Profit & Loss            =       " & FormatAmt(NetProf, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Debt-Equity Ratio = " & FormatAmt(TotDbEq, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Debt. Asset Ratio" Then
                ary(0) = "Debt-Asset Ratio = (Loans+Current Liab.)/(Fixed Asset+Current Asset+Investments)"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Loans         =       " & FormatAmt(DrBalLon, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Liabilities         =       " & FormatAmt(PrYrStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Fixed Asset            =       " & FormatAmt(DrBalFA, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Asset            =       " & FormatAmt(ITrnsStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Investments            =       " & FormatAmt(DrBalInv, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Debt-Asset Ratio = " & FormatAmt(LoDbEq, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Gross Profit Margin Ratio" Then
                ary(0) = "Gross Profit Margin Ratio = Gross Profit / ( Nett Sales + Income (Direct) )"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Gross Profit        =       " & FormatAmt(sAmt, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales         =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Income (Direct)         =       " & FormatAmt(IncAmt, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Gross Profit Margin Ratio = " & FormatAmt(GPRatio, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Net Profit Margin Ratio" Then
                ary(0) = "Nett Prfit Margin Ratio = Nett Profit / ( Nett Sales + Income (Direct) )"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Profit        =       " & FormatAmt(NetProf, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Sales         =       " & FormatAmt(Sales, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Income (Direct)         =       " & FormatAmt(IncAmt, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Profit Margin Ratio = " & FormatAmt(NPPer, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Return on Investment" Then
                ary(0) = "Return on Investment = Nett Profit / Total Asset"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Profit        =       " & FormatAmt(NetProf, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Fixed Asset            =       " & FormatAmt(DrBalFA, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Asset            =       " & FormatAmt(ITrnsStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Investments            =       " & FormatAmt(DrBalInv, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Return on Investment = " & FormatAmt(ROI, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Return on Equity" Then
                ary(0) = "Return on Equity = Nett Profit / Total Equity"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Profit        =       " & FormatAmt(NetProf, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Capital            =       " & FormatAmt(CapAmt, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ' NetProf is shown twice, as the profit and as the Profit & Loss part of the
                ' equity figure, matching its double use in RoE.
                ary(0) = "Profit & Loss            =       " & FormatAmt(NetProf, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Return on Equity = " & FormatAmt(RoE, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            ElseIf ReportFilters(1) = "Return on Working Capital" Then
                ary(0) = "Return on Working Capital = Nett Profit / ( Current Asset - Current Liability )"
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Nett Profit        =       " & FormatAmt(NetProf, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Asset            =       " & FormatAmt(ITrnsStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Current Liability            =       " & FormatAmt(PrYrStk, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = ""
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
                ary(0) = "Return on Working Capital = " & FormatAmt(RoWC, 2)
                itm = New ListViewItem(ary)
                MastList.Items.Add(itm)
            End If
        End If

        ' Runs after either branch. The flags are set, the progress bar is hidden, and DoEvents
        ' lets pending window messages run, so the list and the bar repaint before control
        ' returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
