' Builds an MRP-wise stock ledger for one item in a detail-view ListView. One composed SQL query
' returns the item's non-opening transactions in a date range; they are walked in date and
' voucher-type order to fill In, Out and running-balance columns. A second query supplies opening
' figures, closing figures and unit names for the labels when the ledger is empty. Quantities are
' shown in Main, Alternate or Sub units, or all three side by side, optionally with v3 amounts,
' and column totals build up in Throw_Total_Footer by column index. Every path ends by setting the
' shared report flags and hiding the progress bar.
Option Strict Off
Option Explicit On

Partial Public Class MixReport3


    ''' <summary>
    ''' ReportFilters is read by position. 0 is the item name; 1 with 2 and 3 sets the
    ''' material-centre scope; 4 with 5 and 6 adds a centre or bin filter; 7 and 8 are the inclusive
    ''' date bounds; 9 and 10 are the single-MRP switch and its value; 12 turns on amount columns;
    ''' 13 is the unit mode; 14 turns on the bcn column. The entries are compared with exact strings
    ''' such as "Y", "N", "All" and "ONE", so a value spelled or cased differently matches no branch
    ''' and that filter is not applied.
    ''' </summary>
    Public Sub loadMRPWiseStockLedger(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' The text is a bare predicate on vchtype. It is spliced into the outer WHERE and, after
        ' an "imrp." prefix, into every correlated balance subquery, so it must remain one column
        ' expression that still parses with a table alias in front of it.
        Dim StkLedgerFilter As String
        ' ItemOP, ItemCL and ulcd end up holding the opening, closing and unit name of the last
        ' ledger row in single-unit modes. After the loop they feed the column captions and the
        ' header and footer labels.
        Dim ItemOP As Double, ItemCL As Double
        Dim ulcd As String
        Dim XltUlcd As String
        ' MRP keeps the last ledger row's MRP for the single-MRP header. XMRP holds the same value
        ' taken from the second query.
        Dim MRP As Double, XMRP As Double
        ' The Main, Alt and Sub triples are the All-mode counterparts of ItemOP, ItemCL and ulcd,
        ' one triple per unit. The Op values are also reused inside the loop as the seed for each
        ' unit's first running balance.
        Dim MainOpQty As Double, MainClQty As Double, MainUnit As String
        Dim AltOpQty As Double, AltClQty As Double, AltUnit As String
        Dim SubOpQty As Double, SubClQty As Double, SubUnit As String
        Dim MainOpAmt As Double
        Dim AltOpAmt As Double
        Dim SubOpAmt As Double
        ' The X-prefixed variables mirror the plain ones but are filled from the second query.
        ' They appear in captions and labels only when the ledger query returned no rows, so an
        ' empty period still shows units and balances.
        Dim XItemOP As Double, XItemCL As Double
        Dim XMainOpQty As Double, XMainClQty As Double, XMainUnit As String
        Dim XAltOpQty As Double, XAltClQty As Double, XAltUnit As String
        Dim XSubOpQty As Double, XSubClQty As Double, XSubUnit As String
        ' With the refresh box checked and ReportReload already True, the call loads nothing and
        ' runs only the same shutdown steps as ReportEnd. Only the Else branch sets ReportReload,
        ' and nothing here sets it back to False. After one load, every later call made with the
        ' box checked is skipped until the caller clears ReportReload.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These four steps match the ones at ReportEnd, so a skipped call and a finished load
            ' leave tmpentercnt, reportAbort and the progress bar in the same state. DoEvents lets
            ' the hidden bar repaint before control returns.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' The two exclusion lists differ only in 39, which the second list adds. With the
            ' inventory setting on, vouchers of type 39 stay in the ledger rows and in every
            ' balance sum built from this predicate.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                StkLedgerFilter = "vchtype not in(12,13,26,27,30,31,32,36)"     '1. For JobOutChallan and JobOutCancel Voucher Type Added inventory tab variable on 15sep2010
            Else
                StkLedgerFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"  '1. For JobOutChallan and JobOutCancel Voucher Type Added inventory tab variable on 15sep2010
            End If
            ' The heading label is set unconditionally. Lbl_Header2 to Lbl_Header5 and the footers
            ' are filled near the end of a completed load.
            LableHading.Text = "MRP Wise Stock Ledger"
            ' Items and columns are cleared before anything else, so a reload never mixes rows or
            ' headers from an earlier report. The final column set is added only after the data
            ' loop has run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' ResetHeaders is given the footer-totals array along with the labels. The loop below
            ' treats a blank entry in that array as zero before adding to it, so totals start from
            ' the state left here.
            ResetHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' AddColumnInList is called with the report key before any rows are read. The specific
            ' columns for this report are still added with MastList.Columns.Add after the loop.
            AddColumnInList("MRPWiseStockLedger", MastList)
            ' ItemList is the cell buffer for one ListView row and is reused for every row. The
            ' srno cursor fills it left to right, so the index of a given cell depends on which
            ' optional columns (MRP, bcn, amounts) are switched on.
            Dim ItemList(40) As String
            Dim itm As System.Windows.Forms.ListViewItem
            Dim AddFilter As String = ""
            ' In single-MRP mode the value in filter 10 is freed of thousands separators and
            ' parsed with Val. It is then printed with the invariant culture so the SQL always
            ' gets a dot as the decimal mark. For example "1,250.50" becomes 1250.5 and the clause
            ' " and mrp = 1250.5 ". AddFilter is used only in the single-MRP branches of both
            ' queries.
            If ReportFilters(9) = "Y" Then AddFilter = " and mrp = " & Val(ReportFilters(10).Replace(",", "")).ToString(Globalization.CultureInfo.InvariantCulture) & " "
            ' UBC drives four things together: bcn in the select list, narrowing every balance
            ' subquery to the row's bcn, bcn in the group by, and a bcn cell and column. If bcn
            ' were selected under a different condition, the read at the bcn cell would ask for a
            ' field the recordset does not have.
            Dim UBC As Boolean = False
            If ReportFilters(14) = "Y" Then UBC = True
            Dim Str As String
            ' The select list is built piece by piece. Each correlated subquery compares imrp, a
            ' second alias of the same table, with the outer itemmrpwisedetails row, so every
            ' ledger row carries its own opening and closing sums. The aliases chosen below (mqty,
            ' aqty and sqty in All mode; qty, opqty, clqty and unit otherwise) are the names the
            ' reading loop asks for.
            Str = "SELECT vchno,vchdate,vchcode,vchtype,rectype,dated,itemcode,itemsrno,v3,"
            If UBC = True Then Str = Str & "bcn,"
            ' series and pname are looked up from the voucher header in tran1 by vchcode. pname is
            ' the name of the master whose code equals tran1.v1. If no master matches, pname is
            ' NULL and the Particulars cell is left blank.
            Str = Str & "(select seriescode from tran1 as t where t.vchcode=itemmrpwisedetails.vchcode) as series,"
            Str = Str & "(select name from master1 as m where m.code in (select v1 from tran1 as t where t.vchcode=itemmrpwisedetails.vchcode)) as pname,"
            ' In All mode, three quantity sets with m, a and s prefixes are selected, each with
            ' its own opening sum, closing sum and unit name. The single-unit branches further
            ' down produce one set under shared aliases instead.
            If ReportFilters(13) = "All" Then
                Str = Str & "mainqty as mqty,"
                ' The unit name is resolved in two steps. The item's own master row (code =
                ' itemcode) gives its v1 as a unit code, and that code is looked up again in
                ' master1. The Alternate set uses v4 and the Sub set uses v8 the same way.
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as munit,"
                ' When all MRPs are listed (filter 9 "N"), opening and closing sums cover every
                ' MRP of the item. In the Else branch imrp.mrp=itemmrpwisedetails.mrp is added, so
                ' each row's balances cover only that row's MRP.
                If ReportFilters(9) = "N" Then
                    ' The opening quantity sums only rows with vchtype 0. It leaves out any
                    ' vchcode found in tran2 with adjrectype 25 or 8 and vchtype 9 or 2, the same
                    ' exclusion repeated in every balance subquery. No date bound applies, so the
                    ' opening figure does not move with the From date.
                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    ' With bcn shown, each sum is narrowed to the outer row's bcn. Rows of
                    ' different bcn therefore carry different opening and closing figures.
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as mopqty,"

                    ' The closing quantity drops the vchtype=0 test and sums every qualifying row,
                    ' opening rows included. It has no date limit either, so it is the item's
                    ' total over all dates rather than the balance as of the To date.
                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & " ) as mclqty,"
                Else
                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode "
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as mopqty,"

                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as mclqty,"
                End If
                ' The Alternate set repeats the Main pattern with AltQty as the summed column and
                ' v4 as the unit field, under the a-prefixed aliases the loop reads.
                Str = Str & "AltQty as aqty,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as aunit,"
                If ReportFilters(9) = "N" Then
                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as aopqty,"

                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as aclqty,"
                Else
                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as aopqty,"

                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as aclqty,"
                End If
                ' The Sub set repeats the pattern once more with SubQty and v8, under the
                ' s-prefixed aliases.
                Str = Str & "SubQty as sqty,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as sunit,"
                If ReportFilters(9) = "N" Then
                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as sopqty,"

                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as sclqty,"
                Else
                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as sopqty,"

                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as sclqty,"
                End If
            ElseIf ReportFilters(13) = "Main" Then

                Str = Str & "mainqty as qty,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit,"
                If ReportFilters(9) = "N" Then
                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as opqty,"

                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as clqty,"
                Else
                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as opqty,"

                    Str = Str & "(select sum(mainqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as clqty,"
                End If
            ElseIf ReportFilters(13) = "Alternate" Then
                Str = Str & "AltQty as qty,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit,"
                If ReportFilters(9) = "N" Then
                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as opqty,"

                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as clqty,"
                Else
                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as opqty,"

                    Str = Str & "(select sum(AltQty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as clqty,"
                End If
            ElseIf ReportFilters(13) = "Sub" Then
                Str = Str & "SubQty as qty,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit,"
                If ReportFilters(9) = "N" Then
                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as opqty,"

                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as clqty,"
                Else
                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as opqty,"

                    Str = Str & "(select sum(SubQty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode"
                    If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
                    Str = Str & ") as clqty,"
                End If
            End If
            ' Unlike the quantity sums, the opening amount always matches on mrp, even when all
            ' MRPs are listed. It is the v3 total of the item's opening rows at the outer row's
            ' own MRP, narrowed to bcn when that column is on.
            Str = Str & "(select sum(v3) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and imrp.itemcode=itemmrpwisedetails.itemcode"
            If UBC = True Then Str = Str & "   and  imrp.bcn=itemmrpwisedetails.bcn "
            Str = Str & ") as opamt,"

            Str = Str & "mrp,saleprice1 from itemmrpwisedetails"

            ' Both branches restrict the ledger to the chosen item, to non-opening vouchers
            ' (vchtype<>0) and to the inclusive date range. The single-MRP branch also appends
            ' AddFilter. MasterName2Code converts the item name from filter 0 into the code
            ' compared with itemcode.
            If ReportFilters(9) = "Y" Then
                Str = Str & " where " & StkLedgerFilter & " and vchtype<>0 " & AddFilter & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " "
                ' Filters 7 and 8 pass through CDate before Format2SqlDate, so they must be dates
                ' the current culture can parse. Both bounds use >= and <=, so rows dated on
                ' either end date are included.
                Str = Str & " and dated>=" & Format2SqlDate(CDate(ReportFilters(7)), 0, False) & " and dated<=" & Format2SqlDate(CDate(ReportFilters(8)), 0, False) & " "
            Else
                Str = Str & " where " & StkLedgerFilter & " and vchtype<>0 and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " "
                Str = Str & " and dated>=" & Format2SqlDate(CDate(ReportFilters(7)), 0, False) & " and dated<=" & Format2SqlDate(CDate(ReportFilters(8)), 0, False) & " "
            End If

            ' Filter 4 adds at most one further restriction: mastercode1 matched to the master
            ' named in filter 5, or Bincode matched to the one named in filter 6. "ALL" and any
            ' other value add nothing.
            If ReportFilters(4) = "ALL" Then
                Str = Str & ""
            ElseIf ReportFilters(4) = "Under MC" Then
                Str = Str & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(5), 11, 0) & " "
            ElseIf ReportFilters(4) = "ONE" Then
                Str = Str & " and Bincode = " & MasterData.MasterName2Code(ReportFilters(6), 130, 0) & " "
            End If

            ' Filter 1 scopes by material centre. ONE matches a mastertype 11 master by name or
            ' alias from filter 3, with quotes doubled so A'B is written as 'A''B'. GROUP takes
            ' centres whose parentgrp is in the list returned for filter 2, with -1 appended as
            ' its final element. SELECTED uses the list stored in AppGlobals.TempSelectedMC.
            If ReportFilters(1) = "ONE" Then
                Str = Str & " and  mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(3), "'", "''") & "' or alias='" & Replace(ReportFilters(3), "'", "''") & "') ) "
            ElseIf ReportFilters(1) = "GROUP" Then
                Str = Str & "  and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & getGroupCodesOfGrupcode(ReportFilters(2)) & "-1 )) "
            ElseIf ReportFilters(1) = "ALL" Then
                Str = Str & ""
            ElseIf ReportFilters(1) = "SELECTED" Then
                Str = Str & "  and mastercode1 in (" & AppGlobals.TempSelectedMC & ") "
            End If

            ' A group by is added only in the single-unit modes. It lists the non-aggregate row
            ' columns, including the chosen quantity and v3. All mode gets no group by.
            If ReportFilters(13) = "Main" Then
                Str = Str & " group by vchno,vchdate,vchcode,vchtype,rectype,dated,itemcode,itemsrno,mrp,saleprice1,mainqty,v3 "
            ElseIf ReportFilters(13) = "Alternate" Then
                Str = Str & " group by vchno,vchdate,vchcode,vchtype,rectype,dated,itemcode,itemsrno,mrp,saleprice1,Altqty,v3 "
            ElseIf ReportFilters(13) = "Sub" Then
                Str = Str & " group by vchno,vchdate,vchcode,vchtype,rectype,dated,itemcode,itemsrno,mrp,saleprice1,Subqty,v3 "
            End If
            ' bcn can be appended only where a group by list exists, which is why All mode is
            ' excluded here even when UBC is on.
            If UBC = True And ReportFilters(13) <> "All" Then Str = Str & ",bcn"
            ' The running balances below depend on this order: rows are taken by date, then by
            ' voucher type. Rows sharing both date and type come back in whatever order the
            ' database returns, which can change how intermediate balances read.
            Str = Str & "    order by dated,vchtype"
            Dim srno As Integer
            Dim OpQty As Double, OpAmt As Double
            ' Each balance has three pieces of state. The opening variable holds the running
            ' value. The Condition flag stays 0 until the first row seeds that value from the
            ' query's opening figure. The closing variable is a scratch sum. The unprefixed set
            ' serves single-unit modes, and the M, A and S sets serve All mode.
            Dim Openingqty As Double, OpQtyCondition As Integer, ClQty As Double, OpeningAmount As Double, OpAmtCondition As Integer, ClAmt As Double
            Dim MOpeningQty As Double, MOpQtyCondition As Integer, MClosingQty As Double, MOpeningAmount As Double, MOpAmtCondition As Integer, MClosingAmount As Double
            Dim AOpeningQty As Double, AOpQtyCondition As Integer, AClosingQty As Double, AOpeningAmount As Double, AOpAmtCondition As Integer, AClosingAmount As Double
            Dim SOpeningQty As Double, SOpQtyCondition As Integer, SClosingQty As Double, SOpeningAmount As Double, SOpAmtCondition As Integer, SClosingAmount As Double

            ' All counters and balance state are reset here. Each load therefore starts from the
            ' query's opening figures and never carries balances over from an earlier call.
            srno = 0
            OpQty = 0 : OpAmt = 0
            Openingqty = 0 : OpQtyCondition = 0 : ClQty = 0 : OpeningAmount = 0 : OpAmtCondition = 0 : ClAmt = 0
            MainOpQty = 0 : MainOpAmt = 0
            MOpeningQty = 0 : MOpQtyCondition = 0 : MClosingQty = 0 : MOpeningAmount = 0 : MOpAmtCondition = 0 : MClosingAmount = 0
            AltOpQty = 0 : AltOpAmt = 0
            AOpeningQty = 0 : AOpQtyCondition = 0 : AClosingQty = 0 : AOpeningAmount = 0 : AOpAmtCondition = 0 : AClosingAmount = 0
            SubOpQty = 0 : SubOpAmt = 0
            SOpeningQty = 0 : SOpQtyCondition = 0 : SClosingQty = 0 : SOpeningAmount = 0 : SOpAmtCondition = 0 : SClosingAmount = 0
            '******************************************** MAIN CODE ****************************************************************
            Dim oRs As New ADODB.Recordset

            ' The whole select text goes to RunSqlQueryReturn in a single call, and its recordset
            ' drives both the row loop and, through RecordCount, the later choice between ledger
            ' values and fallback values.
            oRs = QueryExecutor.RunSqlQueryReturn(Str, 1)
            ' reccnt is not declared in this method. It is set to 1 here so that the first row's
            ' progress step divides 1 by the record count.
            reccnt = 1
            ' A RecordCount of -1 skips the row loop entirely. RecordCount is read again after the
            ' loop to choose between ledger values and fallback values for captions and labels.
            If oRs.RecordCount >= 0 Then
                Do While Not oRs.EOF
                    ' The abort test runs before each row, so reportAbort set elsewhere stops the
                    ' load and jumps to ReportEnd, skipping column creation and label text.
                    ' ReportEnd also leaves reportAbort True and nothing here sets it False, so
                    ' the caller must clear it before the next load or the first row aborts at
                    ' once.
                    If AppGlobals.reportAbort = True Then GoTo ReportEnd
                    ' Progress is the share of rows reached so far. With 4 rows the bar reads
                    ' 1/4*100 = 25 on the first pass and 100 on the last.
                    PrgressBar.Value = reccnt / oRs.RecordCount * 100
                    reccnt = reccnt + 1
                    ' Positions 0 to 19 are blanked at the start of each row. Every cell the
                    ' current filters use is written again below, either with a value or with an
                    ' empty string, so no stale text survives between rows.
                    ItemList(0) = "" : ItemList(1) = "" : ItemList(2) = "" : ItemList(3) = "" : ItemList(4) = "" : ItemList(5) = "" : ItemList(6) = "" : ItemList(7) = "" : ItemList(8) = ""
                    ItemList(9) = "" : ItemList(10) = "" : ItemList(11) = "" : ItemList(12) = "" : ItemList(13) = "" : ItemList(14) = "" : ItemList(15) = "" : ItemList(16) = "" : ItemList(17) = ""
                    ItemList(18) = "" : ItemList(19) = ""
                    ' srno is both the write cursor into ItemList and the index into
                    ' Throw_Total_Footer. A footer total therefore always lines up with the column
                    ' whose cell was just written, however many optional columns come before it.
                    srno = 0
                    If oRs.Fields("vchtype").Value <> 0 Then

                        ' The date cell uses VDate when the company date type is the default, and
                        ' a fixed dd-MM-yyyy pattern otherwise. The header range below follows the
                        ' same rule.
                        If AppGlobals.Comp_CompanyDateType = DatetypeDefault Then ItemList(srno) = VDate(oRs.Fields("dated").Value) Else ItemList(srno) = Format(oRs.Fields("dated").Value, "dd-MM-yyyy")
                        srno = srno + 1
                        ItemList(srno) = MasterData.Vchtype2ShortName(oRs.Fields("vchtype").Value)
                        srno = srno + 1
                        ItemList(srno) = Trim(oRs.Fields("vchno").Value)
                        srno = srno + 1

                        ' A NULL pname leaves the Particulars cell empty while the cursor still
                        ' advances, so the later cells stay in their columns.
                        If IsDBNull(oRs.Fields("pname").Value) = False Then ItemList(srno) = oRs.Fields("pname").Value
                        srno = srno + 1
                        ' The MRP cell exists only when all MRPs are listed, because in single-MRP
                        ' mode every row shares the MRP shown in the header. The header loop after
                        ' the data uses the same test, keeping cells and column captions aligned.
                        If ReportFilters(9) = "N" Then
                            ItemList(srno) = Frmt(oRs.Fields("MRP").Value, 2)
                            srno = srno + 1
                        End If
                        ' This tests filter 14 directly rather than UBC; both come from the same
                        ' entry, so the bcn cell and the UBC NO column appear together.
                        If ReportFilters(14) = "Y" Then
                            ItemList(srno) = oRs.Fields("bcn").Value
                            srno = srno + 1
                        End If
                        If ReportFilters(13) = "All" Then
                            ' A positive quantity goes to the In column and a negative one to Out
                            ' as its absolute value, with the other cell left blank. For example,
                            ' an mqty of -3 leaves In empty, writes 3.00 under Out and adds 3 to
                            ' that column's footer total. A zero quantity leaves both cells blank.
                            If oRs.Fields("mqty").Value > 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("mqty").Value, 2)
                                ' A blank footer slot is seeded with 0 before the addition. The
                                ' total is kept as a two-decimal string and turned back into a
                                ' number with CDbl on each row, so a slot holding 5.00 becomes
                                ' 8.00 after a further 3.
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("mqty").Value), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If
                            ' Amount cells follow the same sign split on v3, independent of the
                            ' quantity's sign, and only when filter 12 is "Y". With amounts off,
                            ' these cells do not exist and the cursor skips them.
                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value > 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If
                            If oRs.Fields("mqty").Value < 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("mqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("mqty").Value * -1), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If
                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value < 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value * -1), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If
                            ' A NULL opening sum, meaning the item has no qualifying opening rows,
                            ' counts as 0.
                            If IsDBNull(oRs.Fields("mopqty").Value) Then
                                MainOpQty = 0
                            Else
                                MainOpQty = oRs.Fields("mopqty").Value
                            End If
                            ' The first row seeds the Main balance with mopqty plus its own
                            ' quantity, and each later row adds only its own quantity. With mopqty
                            ' 10 and rows of +5 and -3, the balance column reads 15.00 and then
                            ' 12.00.
                            If MOpQtyCondition = 0 Then
                                MOpeningQty = MainOpQty + oRs.Fields("mqty").Value
                                MOpQtyCondition = 1
                            Else
                                MClosingQty = MOpeningQty + oRs.Fields("mqty").Value
                                MOpeningQty = MClosingQty
                            End If
                            ItemList(srno) = Frmt(MOpeningQty, 2)
                            srno = srno + 1
                            ' The amount balance is seeded from opamt plus v3 on the first row and
                            ' then adds each row's v3. The Alt and Sub blocks seed from the same
                            ' opamt and add the same v3, so in All mode the three amount balances
                            ' always carry the same value.
                            If IsDBNull(oRs.Fields("opamt").Value) Then
                                MainOpAmt = 0
                            Else
                                MainOpAmt = oRs.Fields("opamt").Value
                            End If
                            If MOpAmtCondition = 0 Then
                                MOpeningAmount = MainOpAmt + oRs.Fields("v3").Value
                                MOpAmtCondition = 1
                            Else
                                MClosingAmount = MOpeningAmount + oRs.Fields("v3").Value
                                MOpeningAmount = MClosingAmount
                            End If
                            ' The amount balance is shown without its sign: a balance of -250 is
                            ' written as 250.00, and zero goes through the Else branch as 0.00. No
                            ' footer total is kept for balance columns, only for In and Out.
                            If ReportFilters(12) = "Y" Then
                                If MOpeningAmount > 0 Then
                                    ItemList(srno) = Frmt(MOpeningAmount, 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = Frmt(MOpeningAmount * -1, 2)
                                    srno = srno + 1
                                End If
                            End If
                            ' The Alternate block repeats the Main layout with aqty and aopqty:
                            ' In, optional Amt In, Out, optional Amt Out, balance, optional amount
                            ' balance. Its v3 cells repeat the Main ones but add to their own
                            ' footer slots, because srno has moved on.
                            If oRs.Fields("aqty").Value > 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("aqty").Value), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If

                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value > 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If
                            If oRs.Fields("aqty").Value < 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("aqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("aqty").Value * -1), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If

                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value < 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value * -1), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If

                            ' The Alternate balance is seeded and advanced exactly like the Main
                            ' one, using aopqty and aqty with its own Condition flag. The three
                            ' unit balances therefore never affect each other.
                            If IsDBNull(oRs.Fields("aopqty").Value) Then
                                AltOpQty = 0
                            Else
                                AltOpQty = oRs.Fields("aopqty").Value
                            End If
                            If AOpQtyCondition = 0 Then
                                AOpeningQty = AltOpQty + oRs.Fields("aqty").Value
                                AOpQtyCondition = 1
                            Else
                                AClosingQty = AOpeningQty + oRs.Fields("aqty").Value
                                AOpeningQty = AClosingQty
                            End If
                            ItemList(srno) = Frmt(AOpeningQty, 2)
                            srno = srno + 1
                            If IsDBNull(oRs.Fields("opamt").Value) Then
                                AltOpAmt = 0
                            Else
                                AltOpAmt = oRs.Fields("opamt").Value
                            End If
                            If AOpAmtCondition = 0 Then
                                AOpeningAmount = AltOpAmt + oRs.Fields("v3").Value
                                AOpAmtCondition = 1
                            Else
                                AClosingAmount = AOpeningAmount + oRs.Fields("v3").Value
                                AOpeningAmount = AClosingAmount
                            End If
                            If ReportFilters(12) = "Y" Then
                                If AOpeningAmount > 0 Then
                                    ItemList(srno) = Frmt(AOpeningAmount, 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = Frmt(AOpeningAmount * -1, 2)
                                    srno = srno + 1
                                End If
                            End If
                            ' The Sub block is the third copy of the layout, using sqty and
                            ' sopqty. In All mode a row with amounts on fills 18 cells after the
                            ' fixed and optional leading columns.
                            If oRs.Fields("sqty").Value > 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("sqty").Value), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If

                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value > 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If
                            If oRs.Fields("sqty").Value < 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("sqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("sqty").Value * -1), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If

                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value < 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value * -1), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If

                            ' The Sub balance follows the same seed-then-add rule with sopqty and
                            ' its own flag.
                            If IsDBNull(oRs.Fields("sopqty").Value) Then
                                SubOpQty = 0
                            Else
                                SubOpQty = oRs.Fields("sopqty").Value
                            End If
                            If SOpQtyCondition = 0 Then
                                SOpeningQty = SubOpQty + oRs.Fields("sqty").Value
                                SOpQtyCondition = 1
                            Else
                                SClosingQty = SOpeningQty + oRs.Fields("sqty").Value
                                SOpeningQty = SClosingQty
                            End If
                            ItemList(srno) = Frmt(SOpeningQty, 2)
                            srno = srno + 1
                            If IsDBNull(oRs.Fields("opamt").Value) Then
                                SubOpAmt = 0
                            Else
                                SubOpAmt = oRs.Fields("opamt").Value
                            End If
                            If SOpAmtCondition = 0 Then
                                SOpeningAmount = SubOpAmt + oRs.Fields("v3").Value
                                SOpAmtCondition = 1
                            Else
                                SClosingAmount = SOpeningAmount + oRs.Fields("v3").Value
                                SOpeningAmount = SClosingAmount
                            End If

                            If ReportFilters(12) = "Y" Then
                                If SOpeningAmount > 0 Then
                                    ItemList(srno) = Frmt(SOpeningAmount, 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = Frmt(SOpeningAmount * -1, 2)
                                    srno = srno + 1
                                End If
                            End If

                        Else
                            ' Single-unit modes write the six-cell layout once, reading the qty,
                            ' opqty and opamt aliases that the select list maps to the chosen
                            ' unit.
                            If oRs.Fields("qty").Value > 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("qty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("qty").Value), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If
                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value > 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If
                            If oRs.Fields("qty").Value < 0 Then
                                ItemList(srno) = Frmt(oRs.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("qty").Value * -1), 2)
                                srno = srno + 1
                            Else
                                ItemList(srno) = ""
                                srno = srno + 1
                            End If
                            If ReportFilters(12) = "Y" Then
                                If oRs.Fields("v3").Value < 0 Then
                                    ItemList(srno) = Frmt(oRs.Fields("v3").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(srno))) = 0 Then Throw_Total_Footer(srno) = 0
                                    Throw_Total_Footer(srno) = Frmt(CDbl(Throw_Total_Footer(srno)) + CDbl(oRs.Fields("v3").Value * -1), 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = ""
                                    srno = srno + 1
                                End If
                            End If
                            If IsDBNull(oRs.Fields("opqty").Value) Then
                                OpQty = 0
                            Else
                                OpQty = oRs.Fields("opqty").Value
                            End If
                            ' The same seed-then-add rule applies here: with opqty 0 and rows of
                            ' +4, +6 and -2, the balance reads 4.00, 10.00 and 8.00.
                            If OpQtyCondition = 0 Then
                                Openingqty = OpQty + oRs.Fields("qty").Value
                                OpQtyCondition = 1
                            Else
                                ClQty = Openingqty + oRs.Fields("qty").Value
                                Openingqty = ClQty
                            End If
                            ItemList(srno) = Frmt(Openingqty, 2)
                            srno = srno + 1
                            If IsDBNull(oRs.Fields("opamt").Value) Then
                                OpAmt = 0
                            Else
                                OpAmt = oRs.Fields("opamt").Value
                            End If
                            If OpAmtCondition = 0 Then
                                OpeningAmount = OpAmt + oRs.Fields("v3").Value
                                OpAmtCondition = 1
                            Else
                                ClAmt = OpeningAmount + oRs.Fields("v3").Value
                                OpeningAmount = ClAmt
                            End If
                            If ReportFilters(12) = "Y" Then
                                If OpeningAmount > 0 Then
                                    ItemList(srno) = Frmt(OpeningAmount, 2)
                                    srno = srno + 1
                                Else
                                    ItemList(srno) = Frmt(OpeningAmount * -1, 2)
                                    srno = srno + 1
                                End If
                            End If
                        End If
                    End If
                    ' The row is built from the whole ItemList buffer. Its Tag packs vchcode,
                    ' series and vchtype separated by semicolons, so code handling a selected row
                    ' can split it back into three parts.
                    itm = New System.Windows.Forms.ListViewItem(ItemList)
                    itm.Tag = oRs.Fields("Vchcode").Value & ";" & oRs.Fields("series").Value & ";" & oRs.Fields("vchtype").Value
                    MastList.Items.Add(itm)


                    ' After each row the opening, closing and unit values are read again and
                    ' overwrite the previous ones. When the loop ends they hold the last row's
                    ' figures, which feed the column captions and the header and footer labels.
                    If ReportFilters(13) = "All" Then
                        If IsDBNull(oRs.Fields("mopqty").Value) Then
                            MainOpQty = 0
                        Else
                            MainOpQty = oRs.Fields("mopqty").Value
                        End If
                        If IsDBNull(oRs.Fields("mclqty").Value) Then
                            MainClQty = 0
                        Else
                            MainClQty = oRs.Fields("mclqty").Value
                        End If
                        If IsDBNull(oRs.Fields("munit").Value) Then
                            MainUnit = ""
                        Else
                            MainUnit = oRs.Fields("munit").Value
                        End If
                        If IsDBNull(oRs.Fields("aopqty").Value) Then
                            AltOpQty = 0
                        Else
                            AltOpQty = oRs.Fields("aopqty").Value
                        End If
                        If IsDBNull(oRs.Fields("aclqty").Value) Then
                            AltClQty = 0
                        Else
                            AltClQty = oRs.Fields("aclqty").Value
                        End If
                        If IsDBNull(oRs.Fields("aunit").Value) Then
                            AltUnit = ""
                        Else
                            AltUnit = oRs.Fields("aunit").Value
                        End If
                        If IsDBNull(oRs.Fields("sopqty").Value) Then
                            SubOpQty = 0
                        Else
                            SubOpQty = oRs.Fields("sopqty").Value
                        End If
                        If IsDBNull(oRs.Fields("sclqty").Value) Then
                            SubClQty = 0
                        Else
                            SubClQty = oRs.Fields("sclqty").Value
                        End If
                        If IsDBNull(oRs.Fields("sunit").Value) Then
                            SubUnit = ""
                        Else
                            SubUnit = oRs.Fields("sunit").Value
                        End If
                    Else
                        If IsDBNull(oRs.Fields("opqty").Value) Then
                            ItemOP = 0
                        Else
                            ItemOP = oRs.Fields("opqty").Value
                        End If
                        If IsDBNull(oRs.Fields("clqty").Value) Then
                            ItemCL = 0
                        Else
                            ItemCL = oRs.Fields("clqty").Value
                        End If
                        If IsDBNull(oRs.Fields("unit").Value) Then
                            ulcd = ""
                        Else
                            ulcd = oRs.Fields("unit").Value
                        End If
                    End If
                    ' A NULL mrp is kept as 0. The last row's value is what the single-MRP header
                    ' shows.
                    If IsDBNull(oRs.Fields("mrp").Value) Then
                        MRP = 0
                    Else
                        MRP = oRs.Fields("mrp").Value
                    End If
                    oRs.MoveNext()
                Loop
            End If
            ' Columns are added only after the rows. The fixed ones come first, then MRP and UBC
            ' NO under the same conditions that wrote those cells, so the order of captions
            ' matches the order of ItemList cells.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 150, HorizontalAlignment.Left)
            If ReportFilters(9) = "N" Then
                MastList.Columns.Add("MRP", 100, HorizontalAlignment.Right)
            End If
            If UBC = True Then

                MastList.Columns.Add("UBC NO", 100, HorizontalAlignment.Left)


            End If
            ' The fallback query selects the item's rows with their opening and closing sums and
            ' unit names. It uses the same balance subqueries as the ledger query but with no bcn,
            ' date or material-centre filters. Its results are shown only when the ledger query
            ' returned no rows.
            Dim bstr As String
            bstr = "select itemcode,mrp,"
            ' When all MRPs are listed, the outer query has no vchtype filter and the sums span
            ' every MRP. In the Else branch the sums match on mrp, and the outer WHERE adds
            ' StkLedgerFilter and AddFilter.
            If ReportFilters(9) = "N" Then
                If ReportFilters(13) = "All" Then
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as mopqty,"
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as mclqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as munit,"

                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as aopqty,"
                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as aclqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as aunit,"

                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as sopqty,"
                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as sclqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as sunit"
                ElseIf ReportFilters(13) = "Main" Then
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as opqty,"
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as clqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit"
                ElseIf ReportFilters(13) = "Alternate" Then
                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as opqty,"
                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as clqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit"
                ElseIf ReportFilters(13) = "Sub" Then
                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as opqty,"
                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as clqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit"
                End If
                ' In the all-MRP branch the outer query is limited only to the chosen item, so
                ' every row carries the same item-wide sums.
                bstr = bstr & " from itemmrpwisedetails where itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""

            Else
                If ReportFilters(13) = "All" Then
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as mopqty,"
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as mclqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as munit,"

                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as aopqty,"
                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as aclqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as aunit,"

                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as sopqty,"
                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as sclqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as sunit"
                ElseIf ReportFilters(13) = "Main" Then
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as opqty,"
                    bstr = bstr & " (select sum(mainqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as clqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit"
                ElseIf ReportFilters(13) = "Alternate" Then
                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as opqty,"
                    bstr = bstr & " (select sum(altqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as clqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit"
                ElseIf ReportFilters(13) = "Sub" Then
                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp.vchtype=0 and imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as opqty,"
                    bstr = bstr & " (select sum(subqty) from itemmrpwisedetails as imrp where imrp.mrp=itemmrpwisedetails.mrp and  imrp." & StkLedgerFilter & " and imrp.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) and imrp.itemcode=itemmrpwisedetails.itemcode) as clqty,"
                    bstr = bstr & " (select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemmrpwisedetails.itemcode))as unit"
                End If
                ' In single-MRP mode AddFilter keeps only rows at the chosen MRP, so the fallback
                ' sums and XMRP refer to that MRP.
                bstr = bstr & " from itemmrpwisedetails where " & StkLedgerFilter & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & "" & AddFilter
            End If

            Dim mrs As New ADODB.Recordset

            mrs = QueryExecutor.RunSqlQueryReturn(bstr, 1)
            ' Each fallback row overwrites the X variables, so after the loop they hold the last
            ' row's figures. If the item has no rows at all, the numbers stay 0 and the unit names
            ' stay Nothing, which & later joins as empty text.
            Do While Not mrs.EOF
                If ReportFilters(13) = "All" Then
                    If IsDBNull(mrs.Fields("munit").Value) Then XMainUnit = "" Else XMainUnit = mrs.Fields("munit").Value
                    If IsDBNull(mrs.Fields("aunit").Value) Then XAltUnit = "" Else XAltUnit = mrs.Fields("aunit").Value
                    If IsDBNull(mrs.Fields("sunit").Value) Then XSubUnit = "" Else XSubUnit = mrs.Fields("sunit").Value
                Else
                    XltUlcd = mrs.Fields("unit").Value
                End If
                ' Frmt runs before CDbl, so XMRP carries the same two-decimal value that the
                ' header prints.
                XMRP = CDbl(Frmt(mrs.Fields("mrp").Value, 2))
                If ReportFilters(13) = "All" Then
                    If IsDBNull(mrs.Fields("mopqty").Value) Then
                        XMainOpQty = 0
                    Else
                        XMainOpQty = mrs.Fields("mopqty").Value
                    End If
                    If IsDBNull(mrs.Fields("mclqty").Value) Then
                        XMainClQty = 0
                    Else
                        XMainClQty = mrs.Fields("mclqty").Value
                    End If
                    If IsDBNull(mrs.Fields("aopqty").Value) Then
                        XAltOpQty = 0
                    Else
                        XAltOpQty = mrs.Fields("aopqty").Value
                    End If
                    If IsDBNull(mrs.Fields("aclqty").Value) Then
                        XAltClQty = 0
                    Else
                        XAltClQty = mrs.Fields("aclqty").Value
                    End If
                    If IsDBNull(mrs.Fields("sopqty").Value) Then
                        XSubOpQty = 0
                    Else
                        XSubOpQty = mrs.Fields("sopqty").Value
                    End If
                    If IsDBNull(mrs.Fields("sclqty").Value) Then
                        XSubClQty = 0
                    Else
                        XSubClQty = mrs.Fields("sclqty").Value
                    End If
                Else
                    If IsDBNull(mrs.Fields("opqty").Value) Then
                        XItemOP = 0
                    Else
                        XItemOP = mrs.Fields("opqty").Value
                    End If
                    If IsDBNull(mrs.Fields("clqty").Value) Then
                        XItemCL = 0
                    Else
                        XItemCL = mrs.Fields("clqty").Value
                    End If
                End If
                mrs.MoveNext()
            Loop
            ' Captions take the unit name from the last ledger row when there is one and from the
            ' fallback query otherwise. Amount columns appear only with filter 12 "Y", in the same
            ' In, Out and balance order the loop wrote cells.
            If ReportFilters(13) = "All" Then
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Main Qty.In(" & MainUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Main Qty.In(" & XMainUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Main Amt.In", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Main Qty.Out(" & MainUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Main Qty.Out(" & XMainUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Main Amt.Out", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Main Daily Balance(" & MainUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Main Daily Balance(" & XMainUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Main Amt. DailyBal", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Alt. Qty.In(" & AltUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Alt. Qty.In(" & XAltUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Alt. Amt.In", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Alt. Qty.Out(" & AltUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Alt. Qty.Out(" & XAltUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Alt. Amt.Out", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Alt. Daily Balance(" & AltUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Alt. Daily Balance(" & XAltUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Alt. Amt. DailyBal", 100, HorizontalAlignment.Right)

                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Sub Qty.In(" & SubUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Sub Qty.In(" & XSubUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Sub Amt.In", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Sub Qty.Out(" & SubUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Sub Qty.Out(" & XSubUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Sub Amt.Out", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Sub Daily Balance(" & SubUnit & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Sub Daily Balance(" & XSubUnit & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Sub Amt. DailyBal", 100, HorizontalAlignment.Right)
            Else
                ' The single-unit captions follow the same rule, with ulcd from the ledger and
                ' XltUlcd from the fallback query.
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Qty.In(" & ulcd & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Qty.In(" & XltUlcd & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Amt.In", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Qty.Out(" & ulcd & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Qty.Out(" & XltUlcd & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Amt.Out", 100, HorizontalAlignment.Right)
                If oRs.RecordCount > 0 Then
                    MastList.Columns.Add("Daily Balance(" & ulcd & ")", 150, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Daily Balance(" & XltUlcd & ")", 150, HorizontalAlignment.Right)
                End If
                If ReportFilters(12) = "Y" Then MastList.Columns.Add("Amt. DailyBal", 100, HorizontalAlignment.Right)
            End If


            ' Details view is what makes the added columns and subitems visible. FullRowSelect
            ' lets a click select the whole row whose Tag carries the voucher keys.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Header2 echoes the item name exactly as given in filter 0.
            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            ' Only ONE, GROUP and ALL write Header4. With SELECTED the label keeps its current
            ' text.
            If ReportFilters(1) = "ONE" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(3) Else If ReportFilters(1) = "GROUP" Then Lbl_Header4.Text = "Material Center Group : " & ReportFilters(2) Else If ReportFilters(1) = "ALL" Then Lbl_Header4.Text = "Material Center : ALL"

            ' The date range is echoed from filters 7 and 8 using the same default-or-dd-MM-yyyy
            ' choice as the row dates.
            If AppGlobals.Comp_CompanyDateType = DatetypeDefault Then
                Lbl_Header3.Text = "From : " & VDate(ReportFilters(7)) & " To : " & VDate(ReportFilters(8))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy")
            End If
            ' With no ledger rows, the labels use the fallback figures; otherwise they use the
            ' last ledger row's. In single-MRP mode the header also names the MRP, from XMRP or
            ' MRP respectively, while in all-MRP mode it reads All MRPs.
            If oRs.RecordCount <= 0 Then
                If ReportFilters(9) = "N" Then
                    If ReportFilters(13) = "All" Then
                        Lbl_Header5.Text = "Opn. Bal. = " & Frmt(XMainOpQty, 2) & "(" & XMainUnit & ") ," & Frmt(XAltOpQty, 2) & "(" & XAltUnit & ") ," & Frmt(XSubOpQty, 2) & "(" & XSubUnit & ") , All MRPs"
                    Else
                        Lbl_Header5.Text = "Opening Bal. = " & Frmt(XItemOP, 2) & "(" & XltUlcd & ") , All MRPs"
                    End If
                Else
                    If ReportFilters(13) = "All" Then
                        Lbl_Header5.Text = "Opn. Bal. = " & Frmt(XMainOpQty, 2) & "(" & XMainUnit & ") ," & Frmt(XAltOpQty, 2) & "(" & XAltUnit & ") ," & Frmt(XSubOpQty, 2) & "(" & XSubUnit & ") MRP : " & Frmt(XMRP, 2)
                    Else
                        Lbl_Header5.Text = "Opn. Bal. = " & Frmt(XItemOP, 2) & "(" & XltUlcd & ") , MRP : " & Frmt(XMRP, 2)
                    End If
                End If
                ' The footer shows the closing sums. Those sums are not bounded by the To date, so
                ' they equal the item's total over every qualifying row in the table.
                If ReportFilters(13) = "All" Then
                    Lbl_Footer4.Text = "Cls. Bal. = " & Frmt(XMainClQty, 2) & "(" & XMainUnit & "), " & Frmt(XAltClQty, 2) & "(" & XAltUnit & "), " & Frmt(XSubClQty, 2) & "(" & XSubUnit & ")"
                Else
                    Lbl_Footer4.Text = "Closing Bal. = " & Frmt(XItemCL, 2) & "(" & XltUlcd & ")"
                End If
            Else
                If ReportFilters(9) = "N" Then
                    If ReportFilters(13) = "All" Then
                        Lbl_Header5.Text = "Opn. Bal. = " & Frmt(MainOpQty, 2) & "(" & MainUnit & ") ," & Frmt(AltOpQty, 2) & "(" & AltUnit & ") ," & Frmt(SubOpQty, 2) & "(" & SubUnit & ") , All MRPs"
                    Else
                        Lbl_Header5.Text = "Opening Bal. = " & Frmt(ItemOP, 2) & "(" & ulcd & ") , All MRPs"
                    End If
                Else
                    If ReportFilters(13) = "All" Then
                        Lbl_Header5.Text = "Opn. Bal. = " & Frmt(MainOpQty, 2) & "(" & MainUnit & ") ," & Frmt(AltOpQty, 2) & "(" & AltUnit & ") ," & Frmt(SubOpQty, 2) & "(" & SubUnit & ") , MRP : " & Frmt(MRP, 2)
                    Else
                        Lbl_Header5.Text = "Opening Bal. = " & Frmt(ItemOP, 2) & "(" & ulcd & ") , MRP : " & Frmt(MRP, 2)
                    End If
                End If


                ' This is the same footer layout filled from the last ledger row's closing sums
                ' and unit names.
                If ReportFilters(13) = "All" Then
                    Lbl_Footer4.Text = "Cls. Bal. = " & Frmt(MainClQty, 2) & "(" & MainUnit & "), " & Frmt(AltClQty, 2) & "(" & AltUnit & "), " & Frmt(SubClQty, 2) & "(" & SubUnit & ")"
                Else
                    Lbl_Footer4.Text = "Closing Bal. = " & Frmt(ItemCL, 2) & "(" & ulcd & ")"
                End If
            End If
' ReportEnd is reached both after a normal finish and from the abort check. It sets tmpentercnt
' and reportAbort to True, hides the progress bar and pumps messages so the form updates before
' returning.
ReportEnd:
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
