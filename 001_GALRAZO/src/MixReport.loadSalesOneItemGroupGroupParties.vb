' Builds a party-wise sales analysis for one item group in a ListView. It sets the header labels
' and columns from the ReportFilters list, then runs one query that lists the parties in the
' chosen account group. For each party it runs a second query of scalar subqueries that totals
' quantities, amounts, GST and voucher counts over the date range. Each party's figures go into a
' string array whose slot order mirrors the columns added earlier. The same slot index keeps
' running column totals in Throw_Total_Footer. The reportAbort and tmpentercnt flags and the ByRef
' ReportReload coordinate this routine with its callers across repeated calls.
Imports System.Math
Imports System.Data.SqlClient
Imports ADODB
Imports BKCommon
Partial Public Class MixReport

#Region "Sales Analysis"

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account group and 1 the item group. 2 is a Y/N
    ''' switch for the material-center filter, with 3 its name, and 4 and 5 are the date bounds. 6
    ''' is the mode text (Net Sale, Sales And Sales Return, Sales Only, Sales Return Only) and 7 the
    ''' expression selected from master1 as the party name. 8, 9, 10, 11, 12 and 15 are Y/N switches
    ''' for address, GSTIN, listing every party, GST, voucher counts and amounts. 13 and 14 are only
    ''' copied into each row's Tag.
    ''' </summary>
    Public Sub loadSalesOneItemGroupGroupParties(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company's date type is compared with this constant to choose how the date range is
        ' printed in the header.
        Const BCSystemDate As String = CompanyDateTypeAD
        ' Decides which SQL string-concatenation syntax builds the address subquery below.
        Dim Company_AccountsModel As String = DatabaseHandles.ActiveModel
        ' Counts parties processed so far; it feeds only the progress bar.
        Dim cnt As Long
        ' With refresh checked, a call made after a load has already run (ReportReload True) does
        ' not rebuild anything. It only raises the same completion flags as the end of a normal
        ' run and hides the progress bar, leaving the current rows in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work so that the next call with refresh checked takes the early exit
        ' above; the caller sees the change because the flag is passed ByRef.
        ReportReload = True
        LableHading.Text = "One Item - Group Of Parties Sale Analysis"
        ' Both items and columns are cleared because the column set depends on the filters and is
        ' rebuilt below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        '------Report Header Section---------------

        Call clearheadrfootra(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header shows the raw filter strings; the same names from slots 0 and 1 are later
        ' resolved to codes for the SQL.
        Lbl_Header2.Text = "Account Group  : " & ReportFilters(0)
        Lbl_Header3.Text = "Item Group  : " & ReportFilters(1)
        ' The material-center line is written only when slot 2 is "Y"; otherwise Lbl_Header4 keeps
        ' what the header-clearing call left.
        If ReportFilters(2) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(3)
        ' When the company date type equals the constant, the bounds go through BuildMonthYear;
        ' any other type prints them as dd-MM-yyyy after CDate, so both bounds must parse as
        ' dates.
        If Comp_CompanyDateType = BCSystemDate Then
            Lbl_Header5.Text = "Date From : " & BuildMonthYear(ReportFilters(4)) & " To : " & BuildMonthYear(ReportFilters(5))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        '----------------------------------------------------

        If ReportFilters(8) = "Y" Then
            ' The first column is always the party, 240 wide when the address is shown beside the
            ' name and 330 wide without it.
            MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
        End If

        ' Quantity columns come first among the figures. The mode text must match one of the four
        ' literals exactly, otherwise no quantity, amount, GST or voucher column is added.
        If ReportFilters(6) = "Net Sale" Then
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Sales Only" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If
        ' Each amount mode ends with an Avg Price column; this order must match the order in which
        ' TmpArr slots are filled further down.
        If ReportFilters(15) = "Y" Then
            If ReportFilters(6) = "Net Sale" Then
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Only" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If

        ' GST columns follow the amounts; in Net Sale mode a single column carries sale GST minus
        ' return GST.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(6) = "Sales Only" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Return Only" Then
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Net Sale" Then
                MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Voucher-count columns come last; only the Net Sale column is 100 wide, the rest 60.
        If ReportFilters(12) = "Y" Then
            If ReportFilters(6) = "Sales Only" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Return Only" Then
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Net Sale" Then
                MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
            End If
        End If

        ' The Details view is what shows the added columns as a grid with one row per party.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The string identifies this report to CreateHeader, which runs after every column has
        ' been added.
        Call CreateHeader("SalesOneItemGroupGroupParties", MastList)

        ' Fourteen slots (0 to 13) hold one row's cell texts. The widest layout, Sales And Sales
        ' Return with address, GSTIN, amounts, GST and vouchers, uses 1+1+3+4+2+2 = 13 of them.
        Dim TmpArr(13) As String
        Dim oRs As ADODB.Recordset
        ' The outer query yields one row per distinct v1 from tran1 rows of voucher types 9 and 3,
        ' sorted by the name expression from slot 7. It has no date condition, so a party with any
        ' such voucher at any time is read here and may later be dropped when its period totals
        ' are zero.
        Dim sSql As String = "select v1,pname,adress,gstin from (select v1,(select " & ReportFilters(7) & " from master1 where code in (tran1.v1)) as pname,"
        ' The "Acc_Model" branch joins T2 to T5 with the & operator, the other with concat(); both
        ' put one space between the parts.
        If Company_AccountsModel = "Acc_Model" Then
            sSql &= "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code in (tran1.v1)) as adress,"
        Else
            sSql &= "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code in (tran1.v1)) as adress,"
        End If
        ' T10 of the matching master1 row becomes the value shown in the GSTIN column.
        sSql &= "(select T10 from master1 where code in (tran1.v1)) as gstin"
        ' Only v1 values that are codes of master1 rows with mastertype 2, under the group
        ' resolved from slot 0, are kept; the resolved codes are spliced straight into the IN
        ' list.
        sSql &= " from tran1 where vchtype in (9,3) and v1 in (select code from master1 where mastertype=2 and  parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & "))"
        sSql &= "  group by v1) as v order by pname"
        oRs = New ADODB.Recordset
        ' The recordset's RecordCount is used for the progress percentage, so it must be known
        ' while the rows are read.
        oRs = QueryExecutor.RunSqlQueryReturn(sSql, 1)

        Dim SaleVch, SrtnVch, SaleQty, SrtnQty, NettSaleQty, SaleAmt, SrtnAmt, NettSaleAmt, SaleGstAmt, SrtnGstAmt As Double
        Dim mCount As Integer
        Dim AddFlg As String
        Dim ItmLst As ListViewItem
        cnt = 1
        ' One pass per party: reset the totals, query its figures, build a row if it qualifies,
        ' then move to the next party.
        Do While Not oRs.EOF
            ' reportAbort is checked before each party and is never cleared in this method, while
            ' the end of every run sets it True, so the caller must set it False before calling
            ' again.
            If reportAbort = True Then Exit Do
            ' The percentage uses the counter before it is incremented: the first of 12 parties
            ' gives 1/12*100, stored as 8, the third gives 25 and the last 100.
            PrgressBar.Value = (cnt / oRs.RecordCount) * 100
            cnt = cnt + 1

            SaleVch = 0 : SrtnVch = 0   '------ Obtain Vch Count   Based On (Net Sale in Qty or Amt) OR (Sale Only  OR Sale Return Only)
            SaleQty = 0 : SrtnQty = 0 : NettSaleQty = 0 'Obtain Total Qty Based On (Net Sale in Qty or Amt) OR (Sales And Sales Return  OR Sale Only  OR Sale Return Only)
            SaleAmt = 0 : SrtnAmt = 0 : NettSaleAmt = 0 'Obtain Total Amount Based On (Net Sale in Qty or Amt) OR (Sales And Sales Return  OR Sale Only  OR Sale Return Only)
            SaleGstAmt = 0 : SrtnGstAmt = 0    '------ Obtain GST Amt   Based On (Net Sale in Qty or Amt) OR (Sale Only  OR Sale Return Only)

            ' mCount is the next free slot in TmpArr. It is also the index of that column's
            ' running total in Throw_Total_Footer, which keeps totals aligned with the column
            ' order.
            mCount = 0
            Dim sWhere As String = ""

            ' The query selects DISTINCT mastercode1 from the outer tran2 rows. Each figure is a
            ' scalar subquery that does not refer to the outer row, so every returned row carries
            ' the same totals; the outer FROM only decides whether any row comes back at all.
            sWhere = "select DISTINCT mastercode1 "
            ' Sale voucher count: distinct vchcode in tran2 for items in the group resolved from
            ' slot 1, with vchtype 9. It counts only vouchers that tran1 ties to this party's v1
            ' within the date range; v1 is spliced in unquoted.
            sWhere &= ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (9) "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " ) "
            ' Only "Y" and "N" close the subquery's parentheses. With "Y", the material-center
            ' codes resolved from slot 3 also restrict tran2 by mastercode2.
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as m ) as salevch"
            End If

            ' The same count for voucher type 3, returned as srtnvch.
            sWhere &= ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (3)  "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " ) "
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as v ) as srtnvch"
            End If

            ' Sale quantity: the sum of v145 over trantype 1 rows of type-9 vouchers for this
            ' party, item group and period.
            sWhere &= ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (9)  "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as saleqty"
            End If

            ' Return quantity: the same sum for type-3 vouchers.
            sWhere &= ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (3)"
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " ) "
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as srtnqty"
            End If

            ' Net quantity sums v145 over both voucher types at once, so sale and return rows
            ' offset by their stored signs before the absolute value is taken below.
            sWhere &= ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (9,3) "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as nettsaleqty"
            End If

            ' Sale and return amounts sum v3 per voucher type under the same conditions as the
            ' quantities.
            sWhere &= ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (9) "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as saleamt"
            End If

            sWhere &= ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (3) "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as srtnamt"
            End If

            ' The net amount comes from a different source: actualamt in GSTSummary, matched by
            ' partycode with the same item-group, date and optional mastercode2 conditions, and
            ' with no voucher-type condition.
            sWhere &= ",(select sum(actualamt) from GSTSummary as g where g.partycode in (" & oRs.Fields("v1").Value & ") and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & "))  "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False)
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as nettsaleamt"
            End If

            ' GST totals sum v15+v16+v17 per voucher type; a row where any of the three is NULL
            ' adds nothing, because SQL SUM skips NULL expressions.
            sWhere &= ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (9) "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as salegstamt"
            End If

            sWhere &= ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & oRs.Fields("v1").Value & ") and  vchtype in (3) "
            sWhere &= " and dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                sWhere &= " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(2) = "N" Then
                sWhere &= ") as srtngstamt"
            End If

            ' The outer FROM needs at least one tran2 row of the item group with trantype 1 and
            ' type 9 or 3 in the period, plus the material center when chosen. It has no party
            ' condition, so if no such row exists at all, every party's figures stay zero.
            sWhere &= " FROM tran2 as t  WHERE t.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ")) and t.trantype=1 and t.vchtype in (9,3) "
            sWhere &= " and t.dated >= " & aqf(CDate(ReportFilters(4)), 0, False) & "  and t.dated <= " & aqf(CDate(ReportFilters(5)), 0, False) & ""

            If ReportFilters(2) = "Y" Then
                sWhere &= " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")"
            End If

            Dim rs As ADODB.Recordset
            rs = New ADODB.Recordset
            ' This query runs once per party, so the number of round trips grows with the number
            ' of listed parties.
            rs = QueryExecutor.RunSqlQueryReturn(sWhere, 1)
            ' A NULL sum, meaning no matching rows, leaves the zero set before the query; when
            ' several rows return, each overwrites the totals with the same values.
            Do While Not rs.EOF
                If IsDBNull(rs.Fields("salevch").Value) = False Then SaleVch = rs.Fields("salevch").Value
                If IsDBNull(rs.Fields("srtnvch").Value) = False Then SrtnVch = rs.Fields("srtnvch").Value

                ' Quantities are stored as absolute values: a saleqty of -20 becomes 20, and 20
                ' stays 20.
                If IsDBNull(rs.Fields("saleqty").Value) = False Then
                    If rs.Fields("saleqty").Value < 0 Then
                        SaleQty = rs.Fields("saleqty").Value * -1
                    Else
                        SaleQty = rs.Fields("saleqty").Value
                    End If
                End If
                If IsDBNull(rs.Fields("srtnqty").Value) = False Then
                    If rs.Fields("srtnqty").Value < 0 Then
                        SrtnQty = rs.Fields("srtnqty").Value * -1
                    Else
                        SrtnQty = rs.Fields("srtnqty").Value
                    End If
                End If
                ' The net quantity is made positive as well, so a net of -30 and a net of 30 both
                ' display as 30.00.
                If IsDBNull(rs.Fields("nettsaleqty").Value) = False Then
                    If rs.Fields("nettsaleqty").Value < 0 Then
                        NettSaleQty = rs.Fields("nettsaleqty").Value * -1
                    Else
                        NettSaleQty = rs.Fields("nettsaleqty").Value
                    End If
                End If

                ' Amounts keep their stored sign; only the quantities are made absolute.
                If IsDBNull(rs.Fields("saleamt").Value) = False Then SaleAmt = rs.Fields("saleamt").Value
                If IsDBNull(rs.Fields("srtnamt").Value) = False Then SrtnAmt = rs.Fields("srtnamt").Value
                ' Because it comes from GSTSummary, NettSaleAmt can be non-zero while the
                ' quantities from tran2 are zero, and the reverse.
                If IsDBNull(rs.Fields("nettsaleamt").Value) = False Then NettSaleAmt = rs.Fields("nettsaleamt").Value

                If IsDBNull(rs.Fields("salegstamt").Value) = False Then SaleGstAmt = rs.Fields("salegstamt").Value
                If IsDBNull(rs.Fields("srtngstamt").Value) = False Then SrtnGstAmt = rs.Fields("srtngstamt").Value


                rs.MoveNext()
            Loop

            ' The array is created once and reused for every party, and ListViewItem(TmpArr) turns
            ' all fourteen entries into cells, so each slot is blanked here.
            TmpArr(0) = ""
            TmpArr(1) = ""
            TmpArr(2) = ""
            TmpArr(3) = ""
            TmpArr(4) = ""
            TmpArr(5) = ""
            TmpArr(6) = ""
            TmpArr(7) = ""
            TmpArr(8) = ""
            TmpArr(9) = ""
            TmpArr(10) = ""
            TmpArr(11) = ""
            TmpArr(12) = ""
            TmpArr(13) = ""


            '--------------- Assign Value In List
            If ReportFilters(10) = "Y" Then

                '-----------------Party Name & Address

                If ReportFilters(8) = "Y" Then
                    ' In this branch (slot 10 "Y") every party gets a row even when all its
                    ' figures are zero. With the address shown, name and address share one cell,
                    ' joined by a semicolon.
                    TmpArr(mCount) = oRs.Fields("pname").Value & ";" & oRs.Fields("adress").Value

                    mCount += 1
                Else
                    TmpArr(mCount) = oRs.Fields("pname").Value
                    mCount += 1
                End If


                If ReportFilters(9) = "Y" Then
                    ' Convert.ToString turns a DBNull GSTIN into an empty string instead of
                    ' failing.
                    TmpArr(mCount) = Convert.ToString(oRs.Fields("gstin").Value)
                    mCount += 1
                End If

                '-----------------Sales And Sales Return
                If ReportFilters(6) = "Net Sale" Then       'Only Nett Sale Qty
                    ' An empty footer cell is first set to "0", then this row's value is added and
                    ' the sum stored back as formatted text. For example, "" becomes "0", 0 + 12.5
                    ' gives "12.50", and a next party's 7.5 gives "20.00".
                    TmpArr(mCount) = FormatNumber(NettSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                    Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(NettSaleQty), 2)
                    mCount += 1
                ElseIf ReportFilters(6) = "Sales And Sales Return" Then     'Sale Qty + Return Qty + Nett  Sale Qty
                    ' Sales And Sales Return fills three slots in column order (sale, return, net
                    ' quantity) and totals each one.
                    TmpArr(mCount) = FormatNumber(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                    Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleQty), 2)
                    mCount += 1
                    TmpArr(mCount) = FormatNumber(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                    Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnQty), 2)
                    mCount += 1

                    TmpArr(mCount) = FormatNumber(NettSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                    Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(NettSaleQty), 2)
                    mCount += 1
                ElseIf ReportFilters(6) = "Sales Only" Then     'Sale Qty
                    TmpArr(mCount) = FormatNumber(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                    Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleQty), 2)
                    mCount += 1

                ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return Qty
                    TmpArr(mCount) = FormatNumber(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                    Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnQty), 2)
                    mCount += 1
                End If

                If ReportFilters(15) = "Y" Then
                    If ReportFilters(6) = "Net Sale" Then       'Only Nett Sale Amt

                        ' The GSTSummary net amount is negated both for display and for the
                        ' footer, so a stored -5000 shows as 5,000.00 under default number
                        ' formatting.
                        TmpArr(mCount) = FormatNumber((NettSaleAmt * -1), 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl((NettSaleAmt * -1)), 2)
                        mCount += 1
                        ' Average price is net amount over net quantity, negated: -5000 over 50
                        ' gives 100.00. A zero quantity shows 0.00 instead of dividing, and no
                        ' footer total is kept for averages.
                        If NettSaleQty <> 0 Then
                            TmpArr(mCount) = FormatNumber((NettSaleAmt / NettSaleQty) * -1, 2)
                            mCount += 1
                        Else
                            TmpArr(mCount) = FormatNumber(0, 2)
                            mCount += 1
                        End If
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then     'Sale Amt + Return Amt + Nett  Sale Amt
                        ' Sale and return amounts show their stored sign, while the net amount
                        ' beside them is the negated GSTSummary figure, not sale minus return.
                        TmpArr(mCount) = FormatNumber(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleAmt), 2)
                        mCount += 1
                        TmpArr(mCount) = FormatNumber(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnAmt), 2)
                        mCount += 1
                        TmpArr(mCount) = FormatNumber((NettSaleAmt * -1), 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl((NettSaleAmt * -1)), 2)
                        mCount += 1
                        If NettSaleQty <> 0 Then
                            TmpArr(mCount) = FormatNumber((NettSaleAmt / NettSaleQty) * -1, 2)
                            mCount += 1
                        Else
                            TmpArr(mCount) = FormatNumber(0, 2)
                            mCount += 1
                        End If
                    ElseIf ReportFilters(6) = "Sales Only" Then     'Sale Amt + Avg Price
                        TmpArr(mCount) = FormatNumber(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleAmt), 2)
                        mCount += 1
                        ' The Sales Only average divides the sale amount by the positive sale
                        ' quantity without negating: 3000 over 20 gives 150.00.
                        If SaleQty <> 0 Then
                            TmpArr(mCount) = FormatNumber(SaleAmt / SaleQty, 2)
                            mCount += 1
                        Else
                            TmpArr(mCount) = FormatNumber(0, 2)
                            mCount += 1
                        End If
                    ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return Amt + Avg Price
                        TmpArr(mCount) = FormatNumber(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnAmt), 2)
                        mCount += 1
                        ' The return average works the same way, with a zero return quantity shown
                        ' as 0.00.
                        If SrtnQty <> 0 Then
                            TmpArr(mCount) = FormatNumber(SrtnAmt / SrtnQty, 2)
                            mCount += 1
                        Else
                            TmpArr(mCount) = FormatNumber(0, 2)
                            mCount += 1
                        End If
                    End If

                End If

                If ReportFilters(11) = "Y" Then

                    '----------GST Amt
                    If ReportFilters(6) = "Sales Only" Then     'Sale GST Amt
                        TmpArr(mCount) = FormatNumber(SaleGstAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleGstAmt), 2)
                        mCount += 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return GST Amt
                        TmpArr(mCount) = FormatNumber(SrtnGstAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnGstAmt), 2)
                        mCount += 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then    'Sale GST Amt + Return GST Amt
                        TmpArr(mCount) = FormatNumber(SaleGstAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleGstAmt), 2)
                        mCount += 1

                        TmpArr(mCount) = FormatNumber(SrtnGstAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnGstAmt), 2)
                        mCount += 1

                    ElseIf ReportFilters(6) = "Net Sale" Then  'Net Sale GST Amt
                        ' Net GST is sale GST minus return GST: 180 and 18 give 162.00, and that
                        ' difference is what the footer accumulates.
                        TmpArr(mCount) = FormatNumber(SaleGstAmt - SrtnGstAmt, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleGstAmt - SrtnGstAmt), 2)
                        mCount += 1
                    End If


                End If

                If ReportFilters(12) = "Y" Then

                    '----------Vch
                    If ReportFilters(6) = "Sales Only" Then     'Sale Vch
                        ' Voucher counts are written with two decimals and are never added to the
                        ' footer totals.
                        TmpArr(mCount) = FormatNumber(SaleVch, 2)
                    ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return Vch
                        TmpArr(mCount) = FormatNumber(SrtnVch, 2)

                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then    'Sale Vch + Return Vch


                        ' Both counts take consecutive slots, sale first, matching the column
                        ' order.
                        TmpArr(mCount) = FormatNumber(SaleVch, 2)
                        mCount += 1
                        TmpArr(mCount) = FormatNumber(SrtnVch, 2)
                        mCount += 1
                    ElseIf ReportFilters(6) = "Net Sale" Then  'Net Sale VCH
                        ' The net voucher count is a difference, so 5 sale vouchers and 2 returns
                        ' give 3.00, and more returns than sales give a negative figure.
                        TmpArr(mCount) = FormatNumber(SaleVch - SrtnVch, 2)
                        mCount += 1
                    End If

                End If

                ' The row is made from all fourteen slots, so blank trailing cells exist beyond
                ' the visible columns.
                ItmLst = New ListViewItem(TmpArr)

                ' The Tag packs a fixed tag name, the item group, this party's name and the
                ' filters in a set semicolon-separated order, with a literal "N" between slots 12
                ' and 13. Any reader that splits it depends on that exact order.
                ItmLst.Tag = "SalesOnePartyGroupofItems;" & ReportFilters(1) & ";" & oRs.Fields("pname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(10) & ";" & ReportFilters(15) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";"
                MastList.Items.Add(ItmLst)

            Else

                '-----------------Sales And Sales Return
                If ReportFilters(6) = "Sales Only" Then
                    ' When slot 10 is not "Y", a party is listed only if its relevant quantity is
                    ' non-zero. Sales Only tests the sale quantity, Sales Return Only the return
                    ' quantity, and the other modes either one; amounts, GST and voucher counts
                    ' play no part.
                    AddFlg = CStr(SaleQty <> 0)
                ElseIf ReportFilters(6) = "Sales Return Only" Then
                    AddFlg = CStr(SrtnQty <> 0)
                Else
                    AddFlg = CStr(SaleQty <> 0 Or SrtnQty <> 0)
                End If

                ' AddFlg holds the Boolean as text, "True" or "False", which CBool turns back into
                ' a Boolean here.
                If CBool(AddFlg) = True Then

                    ' From here the row is built the same way as in the branch above. Any change
                    ' to the slot order must be made in both branches and in the column setup at
                    ' the top.
                    If ReportFilters(8) = "Y" Then
                        TmpArr(mCount) = oRs.Fields("pname").Value & ";" & oRs.Fields("adress").Value

                        mCount += 1
                    Else
                        TmpArr(mCount) = oRs.Fields("pname").Value
                        mCount += 1
                    End If

                    If ReportFilters(9) = "Y" Then
                        ' A missing GSTIN again becomes an empty cell through Convert.ToString.
                        TmpArr(mCount) = Convert.ToString(oRs.Fields("gstin").Value)
                        mCount += 1
                    End If

                    '-----------------Sales And Sales Return
                    If ReportFilters(6) = "Net Sale" Then       'Only Nett Sale Qty
                        ' Each figure written here is also added into Throw_Total_Footer at the
                        ' same index, so only the listed parties count toward the footer.
                        TmpArr(mCount) = FormatNumber(NettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(NettSaleQty), 2)
                        mCount += 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then     'Sale Qty + Return Qty + Nett  Sale Qty
                        TmpArr(mCount) = FormatNumber(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleQty), 2)
                        mCount += 1
                        TmpArr(mCount) = FormatNumber(SrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnQty), 2)
                        mCount += 1

                        TmpArr(mCount) = FormatNumber(NettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(NettSaleQty), 2)
                        mCount += 1
                    ElseIf ReportFilters(6) = "Sales Only" Then     'Sale Qty
                        TmpArr(mCount) = FormatNumber(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleQty), 2)
                        mCount += 1

                    ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return Qty
                        TmpArr(mCount) = FormatNumber(SrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                        Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnQty), 2)
                        mCount += 1
                    End If

                    If ReportFilters(15) = "Y" Then
                        If ReportFilters(6) = "Net Sale" Then       'Only Nett Sale Amt

                            ' As above, the GSTSummary net amount is negated for both the cell and
                            ' the footer total.
                            TmpArr(mCount) = FormatNumber((NettSaleAmt * -1), 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl((NettSaleAmt * -1)), 2)
                            mCount += 1
                            If NettSaleQty <> 0 Then
                                TmpArr(mCount) = FormatNumber((NettSaleAmt / NettSaleQty) * -1, 2)
                                mCount += 1
                            Else
                                TmpArr(mCount) = FormatNumber(0, 2)
                                mCount += 1
                            End If
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then     'Sale Amt + Return Amt + Nett  Sale Amt
                            TmpArr(mCount) = FormatNumber(SaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleAmt), 2)
                            mCount += 1
                            TmpArr(mCount) = FormatNumber(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnAmt), 2)
                            mCount += 1
                            TmpArr(mCount) = FormatNumber((NettSaleAmt * -1), 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl((NettSaleAmt * -1)), 2)
                            mCount += 1
                            ' A zero net quantity again gives 0.00 rather than a division.
                            If NettSaleQty <> 0 Then
                                TmpArr(mCount) = FormatNumber((NettSaleAmt / NettSaleQty) * -1, 2)
                                mCount += 1
                            Else
                                TmpArr(mCount) = FormatNumber(0, 2)
                                mCount += 1
                            End If
                        ElseIf ReportFilters(6) = "Sales Only" Then     'Sale Amt + Avg Price
                            TmpArr(mCount) = FormatNumber(SaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleAmt), 2)
                            mCount += 1
                            If SaleQty <> 0 Then
                                ' The average uses the positive sale quantity, with no negation.
                                TmpArr(mCount) = FormatNumber(SaleAmt / SaleQty, 2)
                                mCount += 1
                            Else
                                TmpArr(mCount) = FormatNumber(0, 2)
                                mCount += 1
                            End If
                        ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return Amt + Avg Price
                            TmpArr(mCount) = FormatNumber(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnAmt), 2)
                            mCount += 1
                            If SrtnQty <> 0 Then
                                TmpArr(mCount) = FormatNumber(SrtnAmt / SrtnQty, 2)
                                mCount += 1
                            Else
                                TmpArr(mCount) = FormatNumber(0, 2)
                                mCount += 1
                            End If
                        End If

                    End If

                    If ReportFilters(11) = "Y" Then

                        '----------GST Amt
                        If ReportFilters(6) = "Sales Only" Then     'Sale GST Amt
                            TmpArr(mCount) = FormatNumber(SaleGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleGstAmt), 2)
                            mCount += 1
                        ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return GST Amt
                            TmpArr(mCount) = FormatNumber(SrtnGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnGstAmt), 2)
                            mCount += 1
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then    'Sale GST Amt + Return GST Amt
                            TmpArr(mCount) = FormatNumber(SaleGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleGstAmt), 2)
                            mCount += 1

                            TmpArr(mCount) = FormatNumber(SrtnGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SrtnGstAmt), 2)
                            mCount += 1

                        ElseIf ReportFilters(6) = "Net Sale" Then  'Net Sale GST Amt
                            ' Sale GST minus return GST, totaled like the other GST columns.
                            TmpArr(mCount) = FormatNumber(SaleGstAmt - SrtnGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(mCount))) = 0 Then Throw_Total_Footer(mCount) = CStr(0)
                            Throw_Total_Footer(mCount) = FormatNumber(CDbl(Throw_Total_Footer(mCount)) + CDbl(SaleGstAmt - SrtnGstAmt), 2)
                            mCount += 1
                        End If


                    End If

                    If ReportFilters(12) = "Y" Then

                        '----------Vch
                        If ReportFilters(6) = "Sales Only" Then     'Sale Vch
                            ' Each voucher count fills its own slot and gets no footer total.
                            TmpArr(mCount) = FormatNumber(SaleVch, 2)
                            mCount += 1
                        ElseIf ReportFilters(6) = "Sales Return Only" Then    'Return Vch
                            TmpArr(mCount) = FormatNumber(SrtnVch, 2)
                            mCount += 1

                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then    'Sale Vch + Return Vch
                            TmpArr(mCount) = FormatNumber(SaleVch, 2)
                            mCount += 1
                            TmpArr(mCount) = FormatNumber(SrtnVch, 2)
                            mCount += 1
                        ElseIf ReportFilters(6) = "Net Sale" Then  'Net Sale VCH
                            TmpArr(mCount) = FormatNumber(SaleVch - SrtnVch, 2)
                            mCount += 1
                        End If
                    End If

                    ' The row uses the same fourteen-slot layout and the same Tag layout as rows
                    ' in the list-every-party branch.
                    ItmLst = New ListViewItem(TmpArr)

                    ItmLst.Tag = "SalesOnePartyGroupofItems;" & ReportFilters(1) & ";" & oRs.Fields("pname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(10) & ";" & ReportFilters(15) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & "N" & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";"
                    MastList.Items.Add(ItmLst)
                End If
            End If

            ' A fresh inner recordset is created on each pass, so nothing from one party's query
            ' carries into the next apart from the array slots cleared above.
            oRs.MoveNext()
        Loop
        ' After a normal finish or an abort, both flags are raised and the progress bar is hidden.
        ' Because reportAbort stays True, the next run stops at its first party unless the caller
        ' clears it.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending messages, such as repainting the list and the
        ' hidden bar, before control returns.
        Application.DoEvents()

    End Sub

#End Region

End Class
