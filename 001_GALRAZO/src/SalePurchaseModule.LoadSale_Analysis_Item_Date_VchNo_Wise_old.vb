' Builds an item-wise sales analysis in a ListView. It reads positional report filters and global
' company settings, lays out columns for the chosen report kind and unit, and runs one
' Jet/Access-style SQL query over tran2 voucher lines. It then fills one row per item, or per item
' and MC, with quantities, amounts, average prices, tax and voucher counts. The column layout
' built first and the cell-filling loop at the end branch on the same filters 15 to 19, so the
' running index `result` points both at a column and at the same slot of Throw_Total_Footer, which
' accumulates totals across rows. The shared flags AppGlobals.reportAbort and tmpentercnt are set
' whenever a run ends or is refused, and SqlQuote escapes the quoted text filters.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Math
Imports System.Data.SQLite
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel

Partial Public Class SalePurchaseModule

    ''' <summary>
    ''' ReportFilters is read by position: 0–2 select items (mode, group, name or category), 3–5
    ''' accounts, 6–8 MCs, 9 the range kind, 10 and 12 the voucher or load-sheet bounds, 11 and 13
    ''' the dates, 15 the unit, 16, 17 and 18 the Y flags for amounts, tax and voucher counts, 19
    ''' the report kind, and 20 the amount basis. Throw_Total_Footer is updated in place and is then
    ''' replaced by the array that ADDValueToTotalFooterNew returns. ReportReload is set here for
    ''' the caller to see.
    ''' </summary>
    Public Sub LoadSale_Analysis_Item_Date_VchNo_Wise_old(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose the tax column caption and how
        ' the header dates and load-sheet bounds are formatted.
        Const CompDateIN As String = CompanyDateTypeAD
        ' One-based position of the current recordset row, used only to drive the progress bar.
        Dim cntr As Long

        ' When Refresh is checked and a load has already been flagged, the call does not rebuild
        ' the list. It only hides the progress bar and sets the same end-of-run flags as a
        ' completed run, so the list keeps its current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks that a load is under way, so a later call made while Refresh is checked takes the
        ' early exit above.
        ReportReload = True

        LableHading.Text = "Item Wise Sale (Date Range)"
        ' Columns are cleared along with the items because this call's filters decide the column
        ' set, and that set must line up with the cell indices written in the loop.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Called before the header labels are set below, so where a branch below matches, its text
        ' replaces whatever this call put in Lbl_Header2 to Lbl_Header5.
        Call FillHeadingFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim branchfilter As String = ""
        ' The branch clause restricts lines by t2.seriescode; the helper gets False for ONE and
        ' True for GROUP, and any other group value leaves the clause empty. The same clause is
        ' spliced into the main query and both voucher-count subqueries, so all three see the same
        ' branches.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                branchfilter = branchfilter + " and t2.seriescode in (" & BranchNameToBranchCode4WhereUse(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                branchfilter = branchfilter + " and t2.seriescode in (" & BranchNameToBranchCode4WhereUse(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        Dim SaleitemAmt As Double = 0
        Dim AccountGrpCode1 As String = ""
        ' Account group codes are looked up once because the GROUP account clause appears three
        ' times in the SQL. -1 is appended right after the codes there, so an empty lookup still
        ' yields the valid list ( -1 ).
        If ReportFilters(3) = "GROUP" Then
            AccountGrpCode1 = GetMasterCodes(ReportFilters(4), False)
        End If
        Dim vchtypestr As String = "9"

        ' These three fixed columns match vArray indices 0, 1 and 2, which are filled first in the
        ' loop.
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Hsncode", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Parent Group Name", 150, HorizontalAlignment.Left)

        ' Filter 15 adds one unit column. If it holds none of the three values, no unit column is
        ' added and no quantity is read in the loop, so every quantity stays 0 and every row is
        ' later skipped.
        If ReportFilters(15) = "Main" Then
            MastList.Columns.Add("Main Unit", 120, HorizontalAlignment.Left)
        ElseIf ReportFilters(15) = "Alternate" Then
            MastList.Columns.Add("Alt Unit", 120, HorizontalAlignment.Left)
        ElseIf ReportFilters(15) = "Sub" Then
            MastList.Columns.Add("Sub Unit", 120, HorizontalAlignment.Left)
        End If
        ' Each report kind adds its quantity columns, then amount and Avg Price when filter 16 is
        ' Y, a tax column when 17 is Y, and voucher counts when 18 is Y. The loop writes cells in
        ' exactly this order, so a column added or moved here needs the same change in the
        ' matching loop branch.
        If ReportFilters(19) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Sale Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(17) = "Y" Then
                ' The tax caption depends on the company date type and then on Comp_GSTType; only
                ' the caption changes, and the value shown comes from the GSTSummary sums.
                If AppGlobals.Comp_CompanyDateType = CompDateIN Then
                    MastList.Columns.Add("Vat Amt.", 100, HorizontalAlignment.Left)
                Else
                    If AppGlobals.Comp_GSTType = "VAT" Then
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    Else
                        MastList.Columns.Add("GST Amt.", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch", 120, HorizontalAlignment.Right)
            End If
            vchtypestr = "9"
        ElseIf ReportFilters(19) = "Sales Return Only" Then
            MastList.Columns.Add("Sale Return Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Sale Return Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(17) = "Y" Then
                If AppGlobals.Comp_CompanyDateType = CompDateIN Then
                    MastList.Columns.Add("Vat Amt.", 100, HorizontalAlignment.Left)
                Else
                    If AppGlobals.Comp_GSTType = "VAT" Then
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    Else
                        MastList.Columns.Add("GST Amt.", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch", 120, HorizontalAlignment.Right)
            End If
            vchtypestr = "3"
        ElseIf ReportFilters(19) = "Net Sale" Then
            MastList.Columns.Add("Nett Sale Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Nett Sale Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(17) = "Y" Then
                If AppGlobals.Comp_CompanyDateType = CompDateIN Then
                    MastList.Columns.Add("Vat Amt.", 100, HorizontalAlignment.Left)
                Else
                    If AppGlobals.Comp_GSTType = "VAT" Then
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    Else
                        MastList.Columns.Add("GST Amt.", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch", 120, HorizontalAlignment.Right)
            End If
            vchtypestr = "9,3"
        ElseIf ReportFilters(19) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Qty", 120, HorizontalAlignment.Right)
            If ReportFilters(16) = "Y" Then
                MastList.Columns.Add("Sale Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(17) = "Y" Then
                If AppGlobals.Comp_CompanyDateType = CompDateIN Then
                    MastList.Columns.Add("Vat Amt.", 100, HorizontalAlignment.Left)
                Else
                    If AppGlobals.Comp_GSTType = "VAT" Then
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Left)
                    Else
                        MastList.Columns.Add("GST Amt.", 100, HorizontalAlignment.Left)
                    End If
                End If
            End If
            If ReportFilters(18) = "Y" Then
                MastList.Columns.Add("No. of vch(sale)", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch(sale Return)", 120, HorizontalAlignment.Right)
            End If
            vchtypestr = "9,3"
        End If

        ' Header 2 describes the item filter, header 4 the account filter and header 3 the MC
        ' filter. A mode not listed leaves the label with the text FillHeadingFooter gave it.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item : All Items "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If

        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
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

        ' Date-Wise shows the dates in filters 11 and 13, while Voucher-Wise and Load Sheet-Wise
        ' show the bounds in 10 and 12. Under the CompDateIN date type, both the dates and the
        ' load-sheet bounds go through CDate and FormatDisplayDate; otherwise dates use
        ' dd-MM-yyyy.
        If ReportFilters(9) = "Date-Wise" Then
            If AppGlobals.Comp_CompanyDateType = CompDateIN Then
                Lbl_Header5.Text = "Date From : " & FormatDisplayDate(CDate(ReportFilters(11))) & " To : " & FormatDisplayDate(CDate(ReportFilters(13)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
            End If
        ElseIf ReportFilters(9) = "Voucher-Wise" Then
            Lbl_Header5.Text = "Vch No. From : " & Trim(ReportFilters(10)) & " To : " & Trim(ReportFilters(12))
        ElseIf ReportFilters(9) = "Load Sheet-Wise" Then
            If AppGlobals.Comp_CompanyDateType = CompDateIN Then
                Lbl_Header5.Text = "Load Sheet From : " & FormatDisplayDate(CDate(ReportFilters(10))) & " To : " & FormatDisplayDate(CDate(ReportFilters(12)))
            Else
                ' Outside CompDateIN the load-sheet bounds are not converted to dates; Format with
                ' an empty pattern shows them as their plain text.
                Lbl_Header5.Text = "Load Sheet From : " & Format(ReportFilters(10), "") & " To : " & Format(ReportFilters(12), "")
            End If
        End If


        ' Numeric sorting is attached before rows are added. BeginUpdate below suspends repainting
        ' until EndUpdate, which runs both at the normal end and on abort.
        Call ListViewNumericSorting(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Holds one row's cells. Indices 0 to 15 are cleared for each row and the widest layout
        ' uses 0 to 13, so no value from a previous item reaches a new row.
        Dim vArray(20) As String

        MastList.View = View.Details
        MastList.BeginUpdate()
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim itm As ListViewItem
        Dim ItmNm As String = ""
        Dim UnitNm As String = ""
        Dim aunit As String = ""
        Dim sunit As String = ""
        Dim Itmsaleqty As Double = 0
        Dim Itmsalesqty As Double = 0
        Dim Itmsaleamt As Double = 0
        Dim itmsalereturnqty As Double = 0
        Dim itmsalereturnamt As Double = 0
        Dim ItmNetamt As Double = 0
        Dim ItmAvgrate As Double = 0
        Dim Itmsaleavgrt As Double = 0
        Dim itmsalereturnavgrt As Double = 0
        Dim Itmsalegst As Double = 0
        Dim ItmSalereturngst As Double = 0
        Dim ItmNetgst As Double = 0
        Dim itmSalechg As Double = 0
        Dim ItmSalereturnchg As Double = 0
        Dim ItmNetchg As Double = 0
        Dim result As Double = 0
        Dim sSql As String = ""
        Dim tempmccode As String = ""
        Dim qrysheatfrom As String = ""
        Dim qrysheatto As String = ""
        Dim Hsncode As String = ""
        Dim MCmastercode As String = ",v.mastercode2"
        Dim MCmastercode2 As String = ",t2.mastercode2"
        Dim mcwhr As String = " and t.mastercode2=tran2.mastercode2  "

        ' ALL, SELECTED and GROUP drop the MC code from the inner select, the outer select and the
        ' GROUP BY, so each item collapses to one row. With ONE, or any other mode, v.mastercode2
        ' stays in, and an item whose lines carry several MC codes gives one row per code.
        If ReportFilters(6) = "ALL" Then
            MCmastercode = ""
            MCmastercode2 = ""
            mcwhr = ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            mcwhr = "  and t.mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
            MCmastercode = ""
            MCmastercode2 = ""
        ElseIf ReportFilters(6) = "GROUP" Then
            MCmastercode = ""
            MCmastercode2 = ""
            sSql = sSql & "   select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1) "
            Dim rsMC As ADODB.Recordset
            rsMC = New ADODB.Recordset
            mcwhr = "  and t.mastercode2 in (-999"
            rsMC = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            If rsMC.RecordCount > 0 Then
                Do While Not rsMC.EOF
                    mcwhr = mcwhr & "," & rsMC.Fields("code").Value
                    rsMC.MoveNext()
                Loop
            End If
            mcwhr = mcwhr & ")"
        End If

        ' Load sheet numbers are turned into a voucher-number range. The lower bound is the first
        ' voucher by vchcode whose lsno is at least the From number, and the upper bound is the
        ' last voucher by vchcode whose lsno is at most the To number. A bound is taken only when
        ' that voucher's lsno is positive; otherwise it stays an empty string and the vchno
        ' comparisons below compare against ''.
        If ReportFilters(9) = "Load Sheet-Wise" Then
            Dim rsSheetFrom As ADODB.Recordset
            rsSheetFrom = New ADODB.Recordset
            ' Val turns a non-numeric bound into 0, so a From value of abc gives lsno >= 0.
            sSql = "select top 1 vchno,lsno from tran1 where lsno >= " & Val(ReportFilters(10)) & " order by   vchcode"
            rsSheetFrom = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            If rsSheetFrom.RecordCount > 0 Then
                ' Only the lsno of the first row is tested, and TOP 1 makes the loop run at most
                ' once, so the last vchno read is the only one.
                If rsSheetFrom.Fields("lsno").Value > 0 Then
                    Do While Not rsSheetFrom.EOF
                        qrysheatfrom = Trim(rsSheetFrom.Fields("vchno").Value)
                        rsSheetFrom.MoveNext()
                    Loop
                End If
            End If
            Dim rsSheetTo As ADODB.Recordset
            rsSheetTo = New ADODB.Recordset
            sSql = "select top 1 vchno,lsno from tran1 where lsno <= " & Val(ReportFilters(12)) & " order by   vchcode desc"
            rsSheetTo = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            If rsSheetTo.RecordCount > 0 Then
                If rsSheetTo.Fields("lsno").Value > 0 Then
                    Do While Not rsSheetTo.EOF
                        qrysheatto = Trim(rsSheetTo.Fields("vchno").Value)
                        rsSheetTo.MoveNext()
                    Loop
                End If
            End If
        End If

        Dim sltable As String = "v151"
        If ReportFilters(20) = "Item Basic Amount" Then sltable = "t2.v45"
        ' The query is built in parts. An inner derived table v holds voucher lines, p looks up
        ' each item's parent group, and two derived tables count sale and return lines per item.
        ' All of them are joined on the item code and aggregated once per item, or per item and
        ' MC.
        sSql = "SELECT "
        ' Every quantity set, amount and tax column is summed per item. The loop then picks which
        ' quantity pair to use, so the unit choice does not change the query.
        sSql = sSql & "    v.itemname, v.Hsncode, p.parentname,SUM(v.saleqty1) AS saleqty,SUM(v.saleaqtyalt1) AS saleaqtyalt,SUM(v.salesqtysub1) AS salesqtysub,SUM(v.saleamt1) AS saleamt,SUM(v.itemBasicamt1) AS itemBasicamt,"
        sSql = sSql & "    SUM(v.salereturnqty1) AS salereturnqty, SUM(v.salereturnaqtyalt1) AS salereturnaqtyalt,SUM(v.salegst1) AS salegst,SUM(v.salereturngst1) AS salereturngst,"
        sSql = sSql & "    SUM(v.salereturnsqtysub1) AS salereturnsqtysub,SUM(v.salereturnamt1) AS salereturnamt, SUM(v.Cogs1) AS Cogs, v.mastercode1" & MCmastercode & ", v.unit, v.aunit,v.sunit,"
        ' The count tables are LEFT-joined, so an item with no sale or no return lines in range
        ' gets NULL there, which IIf turns into 0.
        sSql = sSql & "   " & vbTab & "iif (salescnt.salevchcount is not null ,salescnt.salevchcount , 0)AS salevchcount,iif (returns.salereturnvchcount is not null ,returns.salereturnvchcount , 0)AS salereturnvchcount"
        sSql = sSql & "        FROM "
        sSql = sSql & "((("
        ' DISTINCT keeps one row per distinct combination of line fields and joined values, so
        ' identical rows produced by the joins are summed once.
        sSql = sSql & "    Select DISTINCT"
        sSql = sSql & "        t2.dated,t2.vchtype, t2.vchcode, t2.vchno, t2.srno, t2.mastercode1" & MCmastercode2 & ",m1.Name AS itemname, u1.Name AS unit, u2.Name AS aunit,u3.Name AS sunit,"
        ' Each line is pivoted by its voucher type: vchtype 9 fills the sale columns, 3 fills the
        ' return columns, and the other side gets 0. For example, a type 3 line with v145 = 2 and
        ' v45 = 100 adds 2 to salereturnqty1 and 100 to salereturnamt1, and 0 to every sale
        ' column. saleamt1 and itemBasicamt1 both take v45.
        sSql = sSql & "        m1.T5 AS HsnCode,IIf(t2.vchtype=9,t2.v145,0) AS saleqty1, IIf(t2.vchtype=9,t2.v146,0) AS saleaqtyalt1, IIf(t2.vchtype=9,t2.v147,0) AS salesqtysub1,"
        sSql = sSql & "        IIf(t2.vchtype=9,t2.v45,0) AS saleamt1, IIf(t2.vchtype=9,t2.v45,0) AS itemBasicamt1, IIf(t2.vchtype=9,t2.v151,0) AS Cogs1, IIf(t2.vchtype=3,t2.v145,0) AS salereturnqty1,"
        sSql = sSql & "        IIf(t2.vchtype=3,t2.v146,0) AS salereturnaqtyalt1, IIf(t2.vchtype=3,t2.v147,0) AS salereturnsqtysub1,"
        ' Tax is split on gt.vchtype, the GSTSummary row's own type, and each NULL IGST, CGST or
        ' SGST part counts as 0. A line without a GSTSummary row has a NULL gt.vchtype, so both
        ' tax columns are 0 for it. For example, a sale with igst NULL, cgst 9 and sgst 9 gives
        ' salegst1 = 18.
        sSql = sSql & "        IIf(t2.vchtype=3,t2.v45,0) AS salereturnamt1,IIf(gt.vchtype=9, iif(gt.igstamt is not  null , gt.igstamt,0)+iif(gt.cgstamt is not null , gt.cgstamt,0)+iif(gt.sgstamt is not null , gt.sgstamt,0),0) AS salegst1,"
        sSql = sSql & "        IIf(gt.vchtype=3, iif(gt.igstamt is not null , gt.igstamt,0)+iif(gt.cgstamt is not null , gt.cgstamt,0)+iif(gt.sgstamt is not null , gt.sgstamt,0),0) AS salereturngst1"
        sSql = sSql & "    FROM "
        ' GSTSummary is matched on voucher, serial number and item, which ties tax to the
        ' individual line. The three unit names come from the line's v4, v7 and v10 codes.
        sSql = sSql & "     (((((   tran2 AS t2"
        sSql = sSql & "        LEFT JOIN GSTSummary AS gt "
        sSql = sSql & "        ON gt.vchcode = t2.vchcode AND gt.SrNo = t2.srno AND gt.itemcode = t2.mastercode1)"
        sSql = sSql & "        LEFT JOIN master1 AS m1 ON m1.code = t2.mastercode1)"
        sSql = sSql & "        LEFT JOIN master1 AS u1 ON u1.code = t2.v4)"
        sSql = sSql & "        LEFT JOIN master1 AS u2 ON u2.code = t2.v7)"
        sSql = sSql & "        LEFT JOIN master1 AS u3 ON u3.code = t2.v10)"
        sSql = sSql & "    WHERE "

        ' Only trantype 1 lines of types 9 and 3 enter, whatever the report kind. Sale and return
        ' sums are therefore both available, and the kind decides only which of them are shown.
        sSql = sSql & "        t2.trantype=1  AND t2.vchtype IN (9,3)  " & branchfilter

        ' Date-Wise compares dated against filters 11 and 13, with both ends included.
        If ReportFilters(9) = "Date-Wise" Then
            sSql = sSql & " and t2.dated >= " & FormatDateTime(CDate(ReportFilters(11)), DateFormat.GeneralDate, False) & "  and t2.dated <= " & FormatDateTime(CDate(ReportFilters(13)), DateFormat.GeneralDate, False) & " "
        ElseIf ReportFilters(9) = "Load Sheet-Wise" Then
            sSql = sSql & " and ltrim(t2.vchno) >='" & qrysheatfrom & "'  and  ltrim(t2.vchno) <='" & qrysheatto & "' "
        Else
            sSql = sSql & " and ltrim(t2.vchno) >='" & SqlQuote(ReportFilters(10)) & "'  and  ltrim(t2.vchno) <='" & SqlQuote(ReportFilters(12)) & "' and t2.dated >= " & FormatDateTime(AppGlobals.Comp_BooksFrom_Roman, DateFormat.GeneralDate, False) & " and  t2.dated <  " & FormatDateTime(DateAdd(DateInterval.Year, 1, AppGlobals.Comp_BooksFrom_Roman), DateFormat.GeneralDate, False) & ""

        End If
        ' Item filter: ONE resolves the name through MasterName2Code with type 6, GROUP takes type
        ' 6 items under the groups from GetItemGroupCodes, SELECTED uses the code list in
        ' AppGlobals.TempSelectedItem, and CATEGORY looks up mastercategory with MasterName2Code
        ' type 121. ALL adds nothing.
        If ReportFilters(0) = "ONE" Then
            sSql = sSql & " and m1.code  =  " & MasterData.MasterName2Code(ReportFilters(2), 6, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            sSql = sSql & " and t2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            sSql = sSql & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            sSql = sSql & " and t2.mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sSql = sSql & " and t2.mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If
        If ReportFilters(3) = "ONE" Then
            ' For a single account, the voucher header must also have vchtype 9 or 3, so both sale
            ' and return lines pass this filter, while the GROUP, SELECTED and CATEGORY
            ' account filters do not check vchtype.
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlQuote(ReportFilters(5)) & "' or alias='" & SqlQuote(ReportFilters(5)) & "')) and vchtype in (9,3)  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            ' The GROUP, SELECTED and CATEGORY account filters keep lines whose voucher header
            ' account (tran1.v1) lies in the group, in TempSelectedAccount, or in the category
            ' resolved with type 101.
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AccountGrpCode1 & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
        End If
        ' The MC filter acts on the line's mastercode2. ONE matches name or alias among type 11
        ' masters, GROUP uses GetMCGroupCodes, and SELECTED uses the TempSelectedMC list; ALL adds
        ' nothing.
        If ReportFilters(6) = "ONE" Then
            sSql = sSql & " and  t2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlQuote(ReportFilters(8)) & "' or alias='" & SqlQuote(ReportFilters(8)) & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            sSql = sSql & "  and t2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            sSql = sSql & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            sSql = sSql & "  and t2.mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        ' Closes derived table v. p then maps each item code to its parent group's name, and gives
        ' NULL when the item has no parent.
        sSql = sSql & ") AS v"
        sSql = sSql & " LEFT JOIN "
        sSql = sSql & "("
        sSql = sSql & "    SELECT m1.code, m2.name AS parentname FROM master1 AS m1 " & _
                      " LEFT JOIN master1 AS m2 ON m2.code = m1.Parentgrp"
        sSql = sSql & ") AS p ON p.code = v.mastercode1)"
        ' Sale count per item: COUNT(vchcode) counts tran2 lines of type 9, so an item on two
        ' lines of one voucher counts 2. The range, item, account and MC clauses repeat those of
        ' v, and here the account ONE clause requires header type 9.
        sSql = sSql & "LEFT JOIN (SELECT mastercode1, COUNT(vchcode) AS salevchcount"
        sSql = sSql & "    FROM tran2 as t2 where vchtype=9 " & branchfilter & " "
        If ReportFilters(9) = "Date-Wise" Then
            sSql = sSql & " and t2.dated >= " & FormatDateTime(CDate(ReportFilters(11)), DateFormat.GeneralDate, False) & "  and t2.dated <= " & FormatDateTime(CDate(ReportFilters(13)), DateFormat.GeneralDate, False) & " "
        ElseIf ReportFilters(9) = "Load Sheet-Wise" Then
            sSql = sSql & " and ltrim(t2.vchno) >='" & qrysheatfrom & "'  and  ltrim(t2.vchno) <='" & qrysheatto & "' "
        Else
            sSql = sSql & " and ltrim(t2.vchno) >='" & SqlQuote(ReportFilters(10)) & "'  and  ltrim(t2.vchno) <='" & SqlQuote(ReportFilters(12)) & "' and t2.dated >= " & FormatDateTime(AppGlobals.Comp_BooksFrom_Roman, DateFormat.GeneralDate, False) & " and  t2.dated <  " & FormatDateTime(DateAdd(DateInterval.Year, 1, AppGlobals.Comp_BooksFrom_Roman), DateFormat.GeneralDate, False)

        End If
        ' In the count tables, ONE matches the item by name or alias in master1 instead of calling
        ' MasterName2Code.
        If ReportFilters(0) = "ONE" Then
            sSql = sSql & " and t2.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & SqlQuote(ReportFilters(2)) & "' or alias='" & SqlQuote(ReportFilters(2)) & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            sSql = sSql & " and t2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            sSql = sSql & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            sSql = sSql & " and t2.mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sSql = sSql & " and t2.mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If
        If ReportFilters(3) = "ONE" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlQuote(ReportFilters(5)) & "' or alias='" & SqlQuote(ReportFilters(5)) & "')) and vchtype=9  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AccountGrpCode1 & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
        End If
        If ReportFilters(6) = "ONE" Then
            sSql = sSql & " and  t2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlQuote(ReportFilters(8)) & "' or alias='" & SqlQuote(ReportFilters(8)) & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            sSql = sSql & "  and t2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            sSql = sSql & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            sSql = sSql & "  and t2.mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        ' Grouping by item code gives a single count per item, which is what the join on
        ' v.mastercode1 expects.
        sSql = sSql & "    GROUP BY mastercode1 ) AS salescnt ON salescnt.mastercode1 = v.mastercode1)"

        '' sale return
        sSql = sSql & " LEFT JOIN "
        ' The return count mirrors the sale count with vchtype 3, and its account ONE clause
        ' requires header type 3.
        sSql = sSql & "( SELECT mastercode1, COUNT(vchcode) AS salereturnvchcount  FROM tran2 as t2 "
        sSql = sSql & "    WHERE vchtype=3   " & branchfilter & " "
        If ReportFilters(9) = "Date-Wise" Then
            sSql = sSql & " and t2.dated >= " & FormatDateTime(CDate(ReportFilters(11)), DateFormat.GeneralDate, False) & "  and t2.dated <= " & FormatDateTime(CDate(ReportFilters(13)), DateFormat.GeneralDate, False) & " "
        ElseIf ReportFilters(9) = "Load Sheet-Wise" Then
            sSql = sSql & " and ltrim(t2.vchno) >='" & qrysheatfrom & "'  and  ltrim(t2.vchno) <='" & qrysheatto & "' "
        Else
            sSql = sSql & " and ltrim(t2.vchno) >='" & SqlQuote(ReportFilters(10)) & "'  and  ltrim(t2.vchno) <='" & SqlQuote(ReportFilters(12)) & "' and t2.dated >= " & FormatDateTime(AppGlobals.Comp_BooksFrom_Roman, DateFormat.GeneralDate, False) & " and  t2.dated <  " & FormatDateTime(DateAdd(DateInterval.Year, 1, AppGlobals.Comp_BooksFrom_Roman), DateFormat.GeneralDate, False) & ""

        End If
        If ReportFilters(0) = "ONE" Then
            sSql = sSql & " and t2.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & SqlQuote(ReportFilters(2)) & "' or alias='" & SqlQuote(ReportFilters(2)) & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            sSql = sSql & " and t2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            sSql = sSql & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            sSql = sSql & " and t2.mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sSql = sSql & " and t2.mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If
        If ReportFilters(3) = "ONE" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & SqlQuote(ReportFilters(5)) & "' or alias='" & SqlQuote(ReportFilters(5)) & "')) and vchtype=3  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AccountGrpCode1 & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            sSql = sSql & " and  t2.vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
        End If
        If ReportFilters(6) = "ONE" Then
            sSql = sSql & " and  t2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & SqlQuote(ReportFilters(8)) & "' or alias='" & SqlQuote(ReportFilters(8)) & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            sSql = sSql & "  and t2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            sSql = sSql & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            sSql = sSql & "  and t2.mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        sSql = sSql & " GROUP BY mastercode1"
        sSql = sSql & " ) AS returns ON returns.mastercode1 = v.mastercode1"
        ' The count columns are in the GROUP BY so they can be selected without aggregation, which
        ' is possible because each holds one value per item. MCmastercode adds v.mastercode2 here
        ' exactly when the select includes it.
        sSql = sSql & " GROUP BY   v.mastercode1, v.hsncode, v.itemname" & MCmastercode & ","
        sSql = sSql & "    v.unit, v.aunit,  v.sunit,  p.parentname,"
        sSql = sSql & "    salescnt.salevchcount,  returns.salereturnvchcount "
        ' Rows arrive in item-name order, and the loop adds them to the list in that order.
        sSql = sSql & "  ORDER BY   v.itemname"
        Dim rsCount As ADODB.Recordset
        rsCount = New ADODB.Recordset
        ' The recordset is read forward once, and its RecordCount scales the progress bar.
        rsCount = QueryExecutor.RunSqlQueryReturn(sSql, 1)

        cntr = 1
        ' Each iteration checks the abort flag first. When the flag is set, the rows added so far
        ' stay in the list, EndUpdate runs, and the footer totals are not passed to
        ' ADDValueToTotalFooterNew.
        Do While Not rsCount.EOF
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Percentage from the one-based row position; for example, row 3 of 12 gives 25.
            PrgressBar.Value = (cntr / rsCount.RecordCount) * 100
            cntr = cntr + 1
            vArray(0) = ""
            vArray(1) = ""
            vArray(2) = ""
            vArray(3) = ""
            vArray(4) = ""
            vArray(5) = ""
            vArray(6) = ""
            vArray(7) = ""
            vArray(8) = ""
            vArray(9) = ""
            vArray(10) = ""
            vArray(11) = ""
            vArray(12) = ""
            vArray(13) = ""
            vArray(14) = ""
            vArray(15) = ""

            ' All per-item values are reset, so a NULL field leaves 0 or an empty string rather
            ' than the previous item's value.
            result = 0
            SaleitemAmt = 0
            ItmNm = ""
            UnitNm = ""
            aunit = ""
            sunit = ""
            Itmsaleqty = 0
            Itmsalesqty = 0
            Itmsaleamt = 0
            itmsalereturnqty = 0
            itmsalereturnamt = 0
            ItmNetamt = 0
            ItmAvgrate = 0
            Itmsaleavgrt = 0
            itmsalereturnavgrt = 0
            Itmsalegst = 0
            ItmSalereturngst = 0
            ItmNetgst = 0
            itmSalechg = 0
            ItmSalereturnchg = 0
            ItmNetchg = 0
            Hsncode = ""

            ' Text fields are read only when not NULL, so a line with no matching item or unit
            ' master gives an empty name, unit or HSN code.
            If IsDBNull(rsCount.Fields("itemname").Value) = False Then
                ItmNm = rsCount.Fields("itemname").Value
            End If
            If IsDBNull(rsCount.Fields("unit").Value) = False Then
                UnitNm = rsCount.Fields("unit").Value
            End If
            If IsDBNull(rsCount.Fields("aunit").Value) = False Then
                aunit = rsCount.Fields("aunit").Value
            End If
            If IsDBNull(rsCount.Fields("sunit").Value) = False Then
                sunit = rsCount.Fields("sunit").Value
            End If
            If IsDBNull(rsCount.Fields("Hsncode").Value) = False Then
                Hsncode = rsCount.Fields("Hsncode").Value
            End If

            ' The unit filter picks which summed quantity pair feeds the sale and return
            ' quantities; amounts and tax do not depend on it.
            If ReportFilters(15) = "Main" Then
                If IsDBNull(rsCount.Fields("saleqty").Value) = False Then
                    Itmsaleqty = rsCount.Fields("saleqty").Value
                End If
                If IsDBNull(rsCount.Fields("salereturnqty").Value) = False Then
                    itmsalereturnqty = rsCount.Fields("salereturnqty").Value
                End If
            ElseIf ReportFilters(15) = "Alternate" Then
                If IsDBNull(rsCount.Fields("saleaqtyalt").Value) = False Then
                    Itmsaleqty = rsCount.Fields("saleaqtyalt").Value
                End If
                If IsDBNull(rsCount.Fields("salereturnaqtyalt").Value) = False Then
                    itmsalereturnqty = rsCount.Fields("salereturnaqtyalt").Value
                End If
            ElseIf ReportFilters(15) = "Sub" Then
                If IsDBNull(rsCount.Fields("salesqtysub").Value) = False Then
                    Itmsaleqty = rsCount.Fields("salesqtysub").Value
                End If
                If IsDBNull(rsCount.Fields("salereturnsqtysub").Value) = False Then
                    itmsalereturnqty = rsCount.Fields("salereturnsqtysub").Value
                End If
            End If

            ' Amounts are read the same way for every unit choice.
            If IsDBNull(rsCount.Fields("saleamt").Value) = False Then
                Itmsaleamt = rsCount.Fields("saleamt").Value
            End If
            If IsDBNull(rsCount.Fields("salereturnamt").Value) = False Then
                itmsalereturnamt = rsCount.Fields("salereturnamt").Value
            End If

            ' Average sale price is amount divided by quantity, and the display negates it; an
            ' amount of 500 over a quantity of -10 gives -50, shown as 50.
            Itmsaleavgrt = Itmsaleamt / Itmsaleqty

            ' The return average uses the return figures and is shown without negation.
            itmsalereturnavgrt = itmsalereturnamt / itmsalereturnqty

            If IsDBNull(rsCount.Fields("salegst").Value) = False Then
                Itmsalegst = rsCount.Fields("salegst").Value
            End If

            If IsDBNull(rsCount.Fields("salereturngst").Value) = False Then
                ItmSalereturngst = rsCount.Fields("salereturngst").Value
            End If

            If IsDBNull(rsCount.Fields("salevchcount").Value) = False Then
                itmSalechg = rsCount.Fields("salevchcount").Value
            End If
            If IsDBNull(rsCount.Fields("salereturnvchcount").Value) = False Then
                ItmSalereturnchg = rsCount.Fields("salereturnvchcount").Value
            End If
            If IsDBNull(rsCount.Fields("itemBasicamt").Value) = False Then
                SaleitemAmt = rsCount.Fields("itemBasicamt").Value
            End If
            If IsDBNull(rsCount.Fields("Cogs").Value) = False Then
                ItmAvgrate = rsCount.Fields("Cogs").Value
            End If
            ' Sale and return quantities are added, and the result is negated for Net Sale
            ' display; a sale quantity of -10 plus a return of 2 gives -8, shown as 8. Amounts are
            ' subtracted instead, so 500 - 100 = 400.
            Itmsalesqty = Itmsaleqty + itmsalereturnqty
            ItmNetamt = Itmsaleamt - itmsalereturnamt
            ' Net average is net amount over the summed quantity; 400 / -8 = -50, shown negated as
            ' 50.
            ItmAvgrate = ItmNetamt / Itmsalesqty
            ' Net tax adds both tax sums and is shown negated. The Net Sale voucher count uses
            ' only the sale count.
            ItmNetgst = Itmsalegst + ItmSalereturngst
            ItmNetchg = itmSalechg

            ' A row is skipped when the quantity shown for the report kind is zero, and every row
            ' is skipped for an unknown kind. A skipped row adds nothing to the list or the
            ' footer.
            If ReportFilters(19) = "Sales Return Only" Then
                If itmsalereturnqty = 0 Then
                    GoTo skipnextstep
                End If
            ElseIf ReportFilters(19) = "Sales Only" Then
                If Itmsaleqty = 0 Then
                    GoTo skipnextstep
                End If
            ElseIf ReportFilters(19) = "Net Sale" Then
                If Itmsalesqty = 0 Then
                    GoTo skipnextstep
                End If
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                If Itmsalesqty = 0 Then
                    GoTo skipnextstep
                End If
            Else
                GoTo skipnextstep
            End If
            ' result is both the cell index in vArray and the slot index in Throw_Total_Footer. It
            ' advances once per added column, so cells and totals stay aligned with the columns
            ' laid out above.
            vArray(result) = ItmNm
            result = result + 1
            vArray(result) = Hsncode
            result = result + 1

            ' A NULL parent name leaves the cleared cell empty, but result still advances so that
            ' later cells keep their columns.
            If IsDBNull(rsCount.Fields("parentname").Value) = False Then
                vArray(result) = rsCount.Fields("parentname").Value
            End If
            result = result + 1

            If ReportFilters(15) = "Main" Then
                vArray(result) = UnitNm
                result = result + 1
            ElseIf ReportFilters(15) = "Alternate" Then
                vArray(result) = aunit
                result = result + 1
            ElseIf ReportFilters(15) = "Sub" Then
                vArray(result) = sunit
                result = result + 1
            End If

            ' Sales Return Only also needs a non-zero return amount, so a row with a return
            ' quantity but a zero amount is skipped.
            If ReportFilters(19) = "Sales Return Only" Then
                If itmsalereturnqty <> 0 And itmsalereturnamt <> 0 Then
                    vArray(result) = FormatDecimal(itmsalereturnqty, InventorySettings.QtyDecimal)
                    ' A blank footer slot is seeded with 0 because the slot holds a string. With
                    ' Option Strict Off the string total is converted back to a number for the
                    ' addition, so '12.50' + 3 gives 15.5, stored as '15.50' when two decimals are
                    ' set.
                    If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                        Throw_Total_Footer(result) = 0
                    End If
                    Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + itmsalereturnqty, InventorySettings.QtyDecimal)
                    result = result + 1
                    If ReportFilters(16) = "Y" Then
                        vArray(result) = FormatDecimal(itmsalereturnamt, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + itmsalereturnamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                        ' Avg Price cells are not added to the footer, so that slot is not
                        ' totalled here.
                        vArray(result) = FormatDecimal(itmsalereturnavgrt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                    End If
                    If ReportFilters(17) = "Y" Then
                        vArray(result) = FormatDecimal(ItmSalereturngst, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + ItmSalereturngst, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                    End If
                    If ReportFilters(18) = "Y" Then
                        ' Voucher counts are written as plain numbers and are not totalled.
                        vArray(result) = ItmSalereturnchg
                        result = result + 1
                    End If
                Else
                    GoTo SkipLoop
                End If

            ElseIf ReportFilters(19) = "Sales Only" Then
                If Itmsaleqty <> 0 Then
                    ' Sale quantity, average and tax are negated both for the cell and for the
                    ' total, while the sale amount is used as stored.
                    vArray(result) = FormatDecimal(Itmsaleqty * -1, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                        Throw_Total_Footer(result) = 0
                    End If
                    Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (Itmsaleqty * -1), InventorySettings.QtyDecimal)
                    result = result + 1
                    If ReportFilters(16) = "Y" Then
                        vArray(result) = FormatDecimal(Itmsaleamt, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + Itmsaleamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                        vArray(result) = FormatDecimal(Itmsaleavgrt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                    End If
                    If ReportFilters(17) = "Y" Then
                        vArray(result) = FormatDecimal(Itmsalegst * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (Itmsalegst * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                    End If
                    If ReportFilters(18) = "Y" Then
                        vArray(result) = itmSalechg
                        result = result + 1
                    End If
                Else
                    GoTo SkipLoop
                End If

            ElseIf ReportFilters(19) = "Net Sale" Then
                If Itmsalesqty <> 0 Then
                    vArray(result) = FormatDecimal(Itmsalesqty * -1, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                        Throw_Total_Footer(result) = 0
                    End If
                    Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (Itmsalesqty * -1), InventorySettings.QtyDecimal)
                    result = result + 1
                    If ReportFilters(16) = "Y" Then
                        ' In Net Sale the amount, average and tax cells use a fixed two decimals;
                        ' the amount total uses the currency setting, and the tax total uses two
                        ' decimals.
                        vArray(result) = FormatDecimal(ItmNetamt, 2)

                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + ItmNetamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                        vArray(result) = FormatDecimal(ItmAvgrate * -1, 2)
                        result = result + 1
                    End If
                    If ReportFilters(17) = "Y" Then
                        vArray(result) = FormatDecimal(ItmNetgst * -1, 2)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (ItmNetgst * -1), 2)
                        result = result + 1
                    End If
                    If ReportFilters(18) = "Y" Then
                        vArray(result) = ItmNetchg
                        result = result + 1
                    End If
                Else
                    GoTo SkipLoop
                End If

            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                If Itmsalesqty <> 0 Then

                    ' This kind writes sale, return and net quantities, then sale, return and net
                    ' amounts and the net average, in its column order. The return quantity cell
                    ' uses two decimals, while its total uses the quantity setting.
                    vArray(result) = FormatDecimal(Itmsaleqty * -1, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                        Throw_Total_Footer(result) = 0
                    End If
                    Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (Itmsaleqty * -1), InventorySettings.QtyDecimal)
                    result = result + 1
                    vArray(result) = FormatDecimal(itmsalereturnqty, 2)
                    If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                        Throw_Total_Footer(result) = 0
                    End If
                    Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + itmsalereturnqty, InventorySettings.QtyDecimal)
                    result = result + 1
                    vArray(result) = FormatDecimal(Itmsalesqty * -1, InventorySettings.QtyDecimal)

                    If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                        Throw_Total_Footer(result) = 0
                    End If
                    Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (Itmsalesqty * -1), InventorySettings.QtyDecimal)
                    result = result + 1
                    If ReportFilters(16) = "Y" Then
                        vArray(result) = FormatDecimal(Itmsaleamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + Itmsaleamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1

                        vArray(result) = FormatDecimal(itmsalereturnamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + itmsalereturnamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                        vArray(result) = FormatDecimal(ItmNetamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + ItmNetamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                        vArray(result) = FormatDecimal((ItmAvgrate * -1), 2)
                        result = result + 1
                    End If
                    If ReportFilters(17) = "Y" Then
                        vArray(result) = FormatDecimal((ItmNetgst * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(result))) = 0 Then
                            Throw_Total_Footer(result) = 0
                        End If
                        Throw_Total_Footer(result) = FormatDecimal(Throw_Total_Footer(result) + (ItmNetgst * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        result = result + 1
                    End If
                    ' Two count cells, sale then return, match the two count columns added for
                    ' this kind.
                    If ReportFilters(18) = "Y" Then
                        vArray(result) = itmSalechg
                        result = result + 1
                        vArray(result) = ItmSalereturnchg
                        result = result + 1
                    End If
                Else
                    GoTo SkipLoop
                End If

            End If
            AddItem(MastList, vArray, 0, 1, 1, 1, rsCount.Fields("mastercode1").Value)
            itm = New ListViewItem(vArray)
            ' The Tag packs a key, the item name, filters 3 to 17 with 10, 12, 11 and 13 in that
            ' order, then 20, 19 and the item code, all separated by semicolons, so the fields are
            ' positional.
            itm.Tag = "SalesItemWiseStandardDateVoucherWise1;" & ItmNm & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & ReportFilters(20) & ";" & ReportFilters(19) & ";" & rsCount.Fields("mastercode1").Value & ";"
            MastList.Items.Add(itm)
' Both labels mark the same point, so every skip simply moves on to the next record.
SkipLoop:
skipnextstep:
            rsCount.MoveNext()
        Loop

        ' After the loop the list and the accumulated totals go to ADDValueToTotalFooterNew, and
        ' its return value replaces the caller's footer array.
        Throw_Total_Footer = ADDValueToTotalFooterNew(MastList, Throw_Total_Footer)
        MastList.EndUpdate()

        ' These are the same end-of-run flags as the early exit, so reportAbort is left True after
        ' every completed or refused run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so that text can sit inside a '...' SQL literal; for example, it's
    ''' becomes it''s. CStr throws on a DBNull argument.
    ''' </summary>
    Private Function SqlQuote(ByVal value As Object) As String
        Return Replace(CStr(value), "'", "''")
    End Function

End Class
