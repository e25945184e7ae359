' Builds a pending-quantity listing for one quotation reference, item and party in a ListView. It
' rebuilds the columns from the unit-mode and price filters and writes the filter values into the
' header labels. It then runs a single UNION ALL query over vchitemref and turns each returned row
' into a list item. Rows from the method=1 half carry summed quantities and amounts, while rows
' from the method=2 half carry adjustment quantities that a running balance, kept across rows,
' turns into pending quantity and value. Column totals accumulate in the caller's footer array by
' column position, and SqlTextLiteral doubles quotes in the text filters placed into the query.
Partial Public Class MixReport3
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the start and end of the date window, 5 "Due" to filter on due date instead of voucher date,
    ''' 6 unit mode ("ALL", "Main", "Alternate" or "Sub"), 7 "Y" for price and amount columns, 8
    ''' reference code, 9 record type, 10 MC name, 11 bin name, 12 to 16 para1 to para5.
    ''' Throw_Total_Footer is indexed by list column, and ReportReload is passed ByRef so the value
    ''' set here survives into the next call.
    ''' </summary>
    Public Sub loadPurcQuotationsPartyParaWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the row being shown; it feeds only the progress bar.
        Dim RowCounter As Integer
        ' When the refresh box is checked and a report is already loaded, nothing is rebuilt: only
        ' the end-of-run flags are set and the progress bar is hidden, so the current list stays
        ' on screen. Because ReportReload is ByRef, the True set in the Else branch is what sends
        ' the next such call down this short path.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any other work, so the caller's flag already says a report is loaded even
            ' if the query or the row loop below throws.
            ReportReload = True
            LableHading.Text = "Pending Purchase Quotation Details"
            ' Both items and columns are cleared because the column set depends on the unit-mode,
            ' price and unit-setting filters and can differ from one run to the next.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)

            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' In "ALL" mode each enabled unit gets its own block: unit, quantity, adjusted and
            ' pending quantity, plus price and amount when filter 7 is "Y". Example with prices on
            ' and alternate units enabled: the main block takes 5 to 10 and the alternate block 11
            ' to 16. The row loop must add cells under the same conditions and in the same order,
            ' or values land under the wrong headers.
            If ReportFilters(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                ' The alternate and sub blocks are added only when their decimal setting equals
                ' -1; the loop checks the same two settings before writing those cells.
                If InventorySettings.AltQtyDecimal = -1 Then
                    MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                    If ReportFilters(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                End If
                If InventorySettings.SubUnitDecimal = -1 Then
                    MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                    If ReportFilters(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                End If

            Else
                ' Any mode other than "ALL" gets one block; the query fills it from Mainqty,
                ' AltQty or SubQty when the mode is "Main", "Alternate" or "Sub".
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' ConvertDate is used for the CompDateTypeAd company date type, otherwise the plain
            ' dd-MM-yyyy format. Filters 3 and 4 must be text CDate can parse, or this line throws
            ' before any query is built.
            If AppGlobals.Comp_CompanyDateType = CompDateTypeAd Then
                Lbl_Header2.Text = "From : " & ConvertDate(CDate(ReportFilters(3))) & " To : " & ConvertDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' Each parameter code is shown by name through MasterParameterCode2Name; the bin name
            ' is prefixed only when bins are enabled.
            If InventorySettings.EnableBin Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            End If

            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)

            ' Holds the cells of one row and is reused for every row. Its 41 slots (0 to 40) cover
            ' the widest layout: "ALL" mode with three six-column blocks needs 5 + 18 = 23 cells.
            Dim strArr(40) As String
            Dim mCount As Long = -1

            Dim RsTemp As ADODB.Recordset
            Dim StrQuery As String
            Dim mconcatstr As String
            ' Running-balance state for method=2 rows. The ...4 set tracks main quantity in "ALL"
            ' mode, the ...1 set the single block of the other modes, and the Alt and Sub sets the
            ' alternate and sub blocks in "ALL" mode. In each set TotalDue is a first-row flag,
            ' ActualDue the method=1 total read from the row, and ActualCurrent the running
            ' pending quantity.
            Dim ActualDueQty1 As Double, TotalDueQty1 As Double, TotalCurrent1 As Double, ActualCurrentQty1 As Double
            Dim ActualDueQty4 As Double, TotalDueQty4 As Double, TotalCurrent4 As Double, ActualCurrentQty4 As Double
            Dim ActualDueAltQty1 As Double, TotalDueAltQty1 As Double, TotalCurrentAlt1 As Double, ActualCurrentAltQty1 As Double
            Dim ActualDueSubQty1 As Double, TotalDueSubQty1 As Double, TotalCurrentSub1 As Double, ActualCurrentSubQty1 As Double
            ' These text filters go inside single-quoted SQL literals, so their quotes are doubled
            ' first. Filters 8 and 9 are placed into the query without quotes, so they must
            ' already be numeric text.
            Dim mRefNo As String = SqlTextLiteral(ReportFilters(1))
            Dim mPara1 As String = SqlTextLiteral(ReportFilters(12))
            Dim mPara2 As String = SqlTextLiteral(ReportFilters(13))
            Dim mPara3 As String = SqlTextLiteral(ReportFilters(14))
            Dim mPara4 As String = SqlTextLiteral(ReportFilters(15))
            Dim mPara5 As String = SqlTextLiteral(ReportFilters(16))
            ' mconcatstr repeats the outer date window inside every correlated subquery on alias
            ' ip, so each sum counts only rows in the same window; "Due" filters on duedate and
            ' any other value filters on dated.
            If ReportFilters(5) = "Due" Then
                mconcatstr = " and ip.duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                mconcatstr = " and ip.dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' First half of the UNION ALL, for method=1 rows. The voucher series, item name and
            ' party name come from correlated scalar subqueries on tran1 and master1.
            StrQuery = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            StrQuery = StrQuery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                ' These sums are correlated only on itemcode and filtered by MC, bin, refcode,
                ' record type, parameters and window; they don't restrict on vchcode or refno, so
                ' every method=1 row of the result carries the same totals. The tl and p columns
                ' are constant 0 so this half has the same column list as the second, which UNION
                ' ALL requires position by position.
                StrQuery = StrQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is looked up in master1 from the code stored on the item's master
                ' row (mastertype=6): v1 feeds munit, v4 aunit and v8 sunit.
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                StrQuery = StrQuery & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                StrQuery = StrQuery & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' In single-block modes the summed column is always named qty1 and the unit column
                ' unit, whichever quantity field is summed, so the loop reads the same names for
                ' "Main", "Alternate" and "Sub".
                StrQuery = StrQuery & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as qty1,0 as tlqty1,0 as pqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                StrQuery = StrQuery & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as qty1,0 as tlqty1,0 as pqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                StrQuery = StrQuery & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as qty1,0 as tlqty1,0 as pqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums the amount over the same rows as the quantity sums; tlamt is a constant 0
            ' placeholder that keeps the column list equal to the second half.
            StrQuery = StrQuery & " (select sum(amount) from vchitemref as ip where ip.vchtype in(27)  and ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as amt,0 as tlamt"

            ' The outer filter keeps method=1 rows of vchtype 27 within the window, then narrows
            ' below to the item, MC, bin, party, parameters, reference number and code, with the
            ' name filters turned into codes by MasterName2Code.
            If ReportFilters(5) = "Due" Then
                StrQuery = StrQuery & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                StrQuery = StrQuery & "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & "  and vchtype in(27)  and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If

            StrQuery = StrQuery & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            StrQuery = StrQuery & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and para1='" & mPara1 & "' and para2='" & mPara2 & "' and para3='" & mPara3 & "' and para4='" & mPara4 & "' and para5='" & mPara5 & "'"
            StrQuery = StrQuery & " and refno = '" & mRefNo & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Every plain selected column is grouped, so identical rows collapse into one and the
            ' scalar subqueries are evaluated once per group.
            StrQuery = StrQuery & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype"


            ' UNION ALL keeps every row from both halves, duplicates included; the result takes
            ' its column names from the first half, which is what the loop reads by name.
            StrQuery = StrQuery & " union all "

            ' Second half, for method=2 rows; unlike the first half, its outer filter places no
            ' restriction on vchtype.
            StrQuery = StrQuery & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            StrQuery = StrQuery & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                ' Per unit, three values are computed for each method=2 row: the quantity column
                ' sums method=2 rows of this same vchcode; the tl column sums method=1 rows over
                ' the whole window, matching the first half's total; and the p column is the
                ' negated sum over rows of any method for this vchcode.
                StrQuery = StrQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as mqty1,"
                StrQuery = StrQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as tlmqty1,"
                StrQuery = StrQuery & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.vchcode=vchitemref.vchcode" & mconcatstr & ") as pmqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                StrQuery = StrQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as aqty1,"
                StrQuery = StrQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=1 " & mconcatstr & ") as tlaqty1,"
                StrQuery = StrQuery & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.vchcode=vchitemref.vchcode" & mconcatstr & ") as paqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                StrQuery = StrQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as sqty1,"
                StrQuery = StrQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.method=1 " & mconcatstr & ") as tlsqty1,"
                StrQuery = StrQuery & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.vchcode=vchitemref.vchcode" & mconcatstr & ") as psqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                StrQuery = StrQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                StrQuery = StrQuery & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=1 " & mconcatstr & ") as tlqty1,"
                StrQuery = StrQuery & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.vchcode=vchitemref.vchcode" & mconcatstr & ") as pqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                StrQuery = StrQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                StrQuery = StrQuery & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=1 " & mconcatstr & ") as tlqty1,"
                StrQuery = StrQuery & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & " and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "'  and ip.vchcode=vchitemref.vchcode" & mconcatstr & ") as pqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                StrQuery = StrQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as qty1,"
                StrQuery = StrQuery & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=1 " & mconcatstr & ") as tlqty1,"
                StrQuery = StrQuery & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.vchcode=vchitemref.vchcode" & mconcatstr & ") as pqty1,"
                StrQuery = StrQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If


            ' amt is the negated method=2 amount of this voucher, and tlamt the method=1 amount
            ' total; the loop divides tlamt by the tl quantity to get the average rate used to
            ' value the pending quantity.
            StrQuery = StrQuery & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=2 " & mconcatstr & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            StrQuery = StrQuery & " (select sum(amount) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & ReportFilters(8) & "  and ip.para1='" & mPara1 & "' and ip.para2='" & mPara2 & "' and ip.para3='" & mPara3 & "' and ip.para4='" & mPara4 & "' and ip.para5='" & mPara5 & "' and ip.method=1 " & mconcatstr & ") as tlamt"

            If ReportFilters(5) = "Due" Then
                'Second Type
                StrQuery = StrQuery & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                'Second Type
                StrQuery = StrQuery & "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Same item, MC, bin, party, parameter and reference filters as the first half, so
            ' both halves describe one reference line.
            StrQuery = StrQuery & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            StrQuery = StrQuery & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and para1='" & mPara1 & "' and para2='" & mPara2 & "' and para3='" & mPara3 & "' and para4='" & mPara4 & "' and para5='" & mPara5 & "'"
            StrQuery = StrQuery & " and refno = '" & mRefNo & "' and refcode =" & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' The ORDER BY applies to the combined result. The running balance depends on it:
            ' method=2 rows are processed by date, then voucher, each one moving the balance left
            ' by the previous one.
            StrQuery = StrQuery & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype order by dated,vchcode,itemsrno,srno,refcode"

            ' All balance state is reset once per build and never inside the loop, so one balance
            ' per unit spans every method=2 row in the list.
            ActualDueQty4 = 0.0#
            TotalDueQty4 = 0.0#
            TotalCurrent4 = 0.0#
            ActualCurrentQty4 = 0.0#

            ActualDueQty1 = 0.0#
            TotalDueQty1 = 0.0#
            TotalCurrent1 = 0.0#
            ActualCurrentQty1 = 0.0#


            ActualDueAltQty1 = 0.0#
            TotalDueAltQty1 = 0.0#
            TotalCurrentAlt1 = 0.0#
            ActualCurrentAltQty1 = 0.0#

            ActualDueSubQty1 = 0.0#
            TotalDueSubQty1 = 0.0#
            TotalCurrentSub1 = 0.0#
            ActualCurrentSubQty1 = 0.0#


            RsTemp = New ADODB.Recordset


            ' The whole report comes from this single call; the recordset it returns is closed in
            ' the Finally block below.
            RsTemp = QueryExecutor.RunSqlQueryReturn(StrQuery, 1)


            ' Starting at 1 makes the first row show a nonzero share; with 4 records the bar reads
            ' 25, 50, 75 and 100.
            RowCounter = 1
            Try
            ' The loop stops as soon as reportAbort is True. This method never clears that flag
            ' and sets it True when it ends, so it has to be False on entry for any row to be
            ' listed.
            Do While RsTemp.EOF = False
                If AppGlobals.reportAbort Then Exit Do
                PrgressBar.Value = CInt(RowCounter / RsTemp.RecordCount * 100)
                RowCounter = RowCounter + 1

                ' strArr is reused, so every slot is cleared before each row. Cells a row skips,
                ' such as the blank adjusted and pending cells of method=1 rows or the two price
                ' cells jumped by I + 2, must not show the previous row's text.
                strArr(0) = ""
                strArr(1) = ""
                strArr(2) = ""
                strArr(3) = ""
                strArr(4) = ""
                strArr(5) = ""
                strArr(6) = ""
                strArr(7) = ""
                strArr(8) = ""
                strArr(9) = ""
                strArr(10) = ""
                strArr(11) = ""
                strArr(12) = ""
                strArr(13) = ""
                strArr(14) = ""
                strArr(15) = ""
                strArr(16) = ""
                strArr(17) = ""
                strArr(18) = ""
                strArr(19) = ""
                strArr(20) = ""
                strArr(21) = ""
                strArr(22) = ""
                strArr(23) = ""
                strArr(24) = ""
                strArr(25) = ""
                strArr(27) = ""
                strArr(27) = ""
                strArr(28) = ""
                strArr(29) = ""
                strArr(30) = ""
                strArr(31) = ""
                strArr(32) = ""
                strArr(33) = ""
                strArr(34) = ""
                strArr(35) = ""
                strArr(36) = ""
                strArr(37) = ""

                Dim I As Integer
                I = 0
                ' method=1 rows fill the quantity cell and leave adjusted and pending blank;
                ' method=2 rows do the reverse, leaving quantity blank and filling adjusted and
                ' pending.
                If RsTemp.Fields("method").Value = 1 Then
                    ' The amount is shown and totalled as a positive number, whatever sign the sum
                    ' returns.
                    If RsTemp.Fields("amt").Value < 0 Then
                        RsTemp.Fields("amt").Value = RsTemp.Fields("amt").Value * -1
                    End If
                    strArr(I) = RsTemp.Fields("refno").Value
                    I = I + 1
                    strArr(I) = Format(RsTemp.Fields("dated").Value, "dd-MM-yyyy")
                    I = I + 1
                    strArr(I) = Trim(RsTemp.Fields("vchno").Value)
                    I = I + 1
                    strArr(I) = MasterData.Vchtype2ShortName(RsTemp.Fields("vchtype").Value)
                    I = I + 1
                    strArr(I) = RsTemp.Fields("Iname").Value
                    I = I + 1
                    If ReportFilters(6) = "ALL" Then
                        strArr(I) = RsTemp.Fields("munit").Value
                        I = I + 1
                        strArr(I) = FormatDecimal(RsTemp.Fields("mqty1").Value, 2)
                        ' A blank footer slot is seeded with 0 so CDbl gets a number; the new sum
                        ' is reformatted to two decimals after every row. Example: slot empty, row
                        ' quantity 12.5 gives "12.50"; a next row of 7.25 gives "19.75".
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("mqty1").Value), 2)
                        I = I + 1
                        strArr(I) = ""
                        I = I + 1
                        strArr(I) = ""
                        I = I + 1

                        If ReportFilters(7) = "Y" Then
                            ' Price is the amount divided by this block's quantity. Example: amt
                            ' 1000 and mqty1 40 give 25.00; the amount cell then shows 1000.00 and
                            ' is added to the footer at its own column.
                            strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value / RsTemp.Fields("mqty1").Value, 2)
                            I = I + 1
                            strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("amt").Value), 2)
                            I = I + 1
                        End If
                        If InventorySettings.AltQtyDecimal = -1 Then
                            strArr(I) = RsTemp.Fields("aunit").Value
                            I = I + 1
                            strArr(I) = FormatDecimal(RsTemp.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("aqty1").Value), 2)
                            I = I + 1
                            strArr(I) = ""
                            I = I + 1
                            strArr(I) = ""
                            I = I + 1

                            If ReportFilters(7) = "Y" Then
                                strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value / RsTemp.Fields("aqty1").Value, 2)
                                I = I + 1
                                strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("amt").Value), 2)
                                I = I + 1
                            End If
                        End If
                        ' Same rule for the sub block, which always follows the alternate block
                        ' when both are on.
                        If InventorySettings.SubUnitDecimal = -1 Then
                            strArr(I) = RsTemp.Fields("sunit").Value
                            I = I + 1
                            strArr(I) = FormatDecimal(RsTemp.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("sqty1").Value), 2)
                            I = I + 1
                            strArr(I) = ""
                            I = I + 1
                            strArr(I) = ""
                            I = I + 1

                            If ReportFilters(7) = "Y" Then
                                strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value / RsTemp.Fields("sqty1").Value, 2)
                                I = I + 1
                                strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("amt").Value), 2)
                                I = I + 1
                            End If
                        End If
                    Else
                        ' Single-block modes read qty1 and unit, whichever quantity field the
                        ' query summed into them.
                        strArr(I) = RsTemp.Fields("unit").Value
                        I = I + 1
                        strArr(I) = FormatDecimal(RsTemp.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                        Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("qty1").Value), 2)
                        I = I + 1
                        strArr(I) = ""
                        I = I + 1
                        strArr(I) = ""
                        I = I + 1

                        If ReportFilters(7) = "Y" Then
                            strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value / RsTemp.Fields("qty1").Value, 2)
                            I = I + 1
                            strArr(I) = FormatDecimal(RsTemp.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("amt").Value), 2)
                            I = I + 1
                        End If
                    End If
                    ' The item takes its cells from all 41 strings in strArr, so trailing empty
                    ' strings beyond the last column have no header. The Tag holds vchcode, series
                    ' and vchtype, each followed by a semicolon.
                    Dim LvItem As System.Windows.Forms.ListViewItem
                    LvItem = New System.Windows.Forms.ListViewItem(strArr)
                    LvItem.Tag = RsTemp.Fields("vchcode").Value & ";" & RsTemp.Fields("series").Value & ";" & RsTemp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LvItem)
                Else
                    ' tlamt is DBNull when no method=1 rows match, so it is checked before the
                    ' sign test; a negative total is flipped to positive before it is used for
                    ' pricing.
                    If Not IsDBNull(RsTemp.Fields("tlamt").Value) AndAlso RsTemp.Fields("tlamt").Value < 0 Then
                        RsTemp.Fields("tlamt").Value = RsTemp.Fields("tlamt").Value * -1
                    End If
                    strArr(I) = RsTemp.Fields("refno").Value
                    I = I + 1
                    strArr(I) = Format(RsTemp.Fields("dated").Value, "dd-MM-yyyy")
                    I = I + 1
                    strArr(I) = Trim(RsTemp.Fields("vchno").Value)
                    I = I + 1
                    strArr(I) = MasterData.Vchtype2ShortName(RsTemp.Fields("vchtype").Value)
                    I = I + 1
                    strArr(I) = RsTemp.Fields("Iname").Value
                    I = I + 1

                    If ReportFilters(6) = "ALL" Then
                        strArr(I) = RsTemp.Fields("munit").Value
                        I = I + 1

                        ' Quantity cell stays blank for method=2 rows.
                        strArr(I) = ""
                        I = I + 1

                        ' The adjusted quantity is shown and added to the footer as its absolute
                        ' value, so negative and positive adjustments both increase the total.
                        If RsTemp.Fields("mqty1").Value < 0 Then
                            strArr(I) = FormatDecimal(RsTemp.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("mqty1").Value * -1), 2)
                            I = I + 1
                        Else
                            strArr(I) = FormatDecimal(RsTemp.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("mqty1").Value), 2)
                            I = I + 1
                        End If

                        ' The method=1 total is read on every row but used only on the first
                        ' method=2 row. Example: tlmqty1 100 and first row mqty1 -30 give a
                        ' balance of 70 and set the flag; a next row of -20 gives 50. The signed
                        ' quantity moves the balance even though its cell shows the absolute
                        ' value.
                        If IsDBNull(RsTemp.Fields("tlmqty1").Value) Then
                            ActualDueQty4 = 0
                        Else
                            ActualDueQty4 = RsTemp.Fields("tlmqty1").Value
                        End If
                        If TotalDueQty4 = 0 Then
                            ActualCurrentQty4 = ActualDueQty4 + RsTemp.Fields("mqty1").Value
                            TotalDueQty4 = 1
                        Else
                            TotalCurrent4 = ActualCurrentQty4 + RsTemp.Fields("mqty1").Value
                            ActualCurrentQty4 = TotalCurrent4
                        End If

                        ' Pending is shown as an absolute value and, unlike quantity and adjusted
                        ' quantity, is not added to the footer.
                        If ActualCurrentQty4 < 0 Then
                            strArr(I) = FormatDecimal(ActualCurrentQty4 * -1, 2)
                            I = I + 1
                        Else
                            strArr(I) = FormatDecimal(ActualCurrentQty4, 2)
                            I = I + 1
                        End If

                        If ReportFilters(7) = "Y" AndAlso IsDBNull(RsTemp.Fields("tlmqty1").Value) Then
                            I = I + 2
                        ElseIf ReportFilters(7) = "Y" Then
                            ' Rate is tlamt / tlmqty1, the average method=1 rate, and pending
                            ' value is that rate times the current balance. Example: tlamt 2000,
                            ' tlmqty1 100 and balance 70 give price 20.00 and amount 1400.00,
                            ' which is added to the amount footer; the signed balance is used
                            ' here, not the displayed absolute one.
                            strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlmqty1").Value, 2)
                            I = I + 1
                            strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlmqty1").Value * ActualCurrentQty4, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlmqty1").Value * ActualCurrentQty4), 2)
                            I = I + 1
                        End If

                        ' The alternate block repeats the main-block logic with its own balance,
                        ' so alternate and main quantities never mix.
                        If InventorySettings.AltQtyDecimal = -1 Then
                            strArr(I) = RsTemp.Fields("aunit").Value
                            I = I + 1

                            strArr(I) = ""
                            I = I + 1

                            If RsTemp.Fields("aqty1").Value < 0 Then
                                strArr(I) = FormatDecimal(RsTemp.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("aqty1").Value * -1), 2)
                                I = I + 1
                            Else
                                strArr(I) = FormatDecimal(RsTemp.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("aqty1").Value), 2)
                                I = I + 1
                            End If

                            ' The alternate method=1 total seeds the alternate balance only on the
                            ' first method=2 row; later rows keep adding aqty1 to the carried
                            ' value.
                            If IsDBNull(RsTemp.Fields("tlaqty1").Value) Then
                                ActualDueAltQty1 = 0
                            Else
                                ActualDueAltQty1 = RsTemp.Fields("tlaqty1").Value
                            End If
                            If TotalDueAltQty1 = 0 Then
                                ActualCurrentAltQty1 = ActualDueAltQty1 + RsTemp.Fields("aqty1").Value
                                TotalDueAltQty1 = 1
                            Else
                                TotalCurrentAlt1 = ActualCurrentAltQty1 + RsTemp.Fields("aqty1").Value
                                ActualCurrentAltQty1 = TotalCurrentAlt1
                            End If

                            If ActualCurrentAltQty1 < 0 Then
                                strArr(I) = FormatDecimal(ActualCurrentAltQty1 * -1, 2)
                                I = I + 1
                            Else
                                strArr(I) = FormatDecimal(ActualCurrentAltQty1, 2)
                                I = I + 1
                            End If

                            If ReportFilters(7) = "Y" AndAlso IsDBNull(RsTemp.Fields("tlaqty1").Value) Then
                                I = I + 2
                            ElseIf ReportFilters(7) = "Y" Then
                                strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlaqty1").Value, 2)
                                I = I + 1
                                strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlaqty1").Value * ActualCurrentAltQty1, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlaqty1").Value * ActualCurrentAltQty1), 2)
                                I = I + 1
                            End If
                        End If


                        ' The sub block repeats the same logic with the Sub set of balance
                        ' variables.
                        If InventorySettings.SubUnitDecimal = -1 Then
                            strArr(I) = RsTemp.Fields("sunit").Value
                            I = I + 1

                            strArr(I) = ""
                            I = I + 1

                            If RsTemp.Fields("sqty1").Value < 0 Then
                                strArr(I) = FormatDecimal(RsTemp.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("sqty1").Value * -1), 2)
                                I = I + 1
                            Else
                                strArr(I) = FormatDecimal(RsTemp.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("sqty1").Value), 2)
                                I = I + 1
                            End If

                            ' The sub method=1 total seeds the sub balance on the first method=2
                            ' row only, exactly as in the main and alternate blocks.
                            If IsDBNull(RsTemp.Fields("tlsqty1").Value) Then
                                ActualDueSubQty1 = 0
                            Else
                                ActualDueSubQty1 = RsTemp.Fields("tlsqty1").Value
                            End If
                            If TotalDueSubQty1 = 0 Then
                                ActualCurrentSubQty1 = ActualDueSubQty1 + RsTemp.Fields("sqty1").Value
                                TotalDueSubQty1 = 1
                            Else
                                TotalCurrentSub1 = ActualCurrentSubQty1 + RsTemp.Fields("sqty1").Value
                                ActualCurrentSubQty1 = TotalCurrentSub1
                            End If

                            If ActualCurrentSubQty1 < 0 Then
                                strArr(I) = FormatDecimal(ActualCurrentSubQty1 * -1, 2)
                                I = I + 1
                            Else
                                strArr(I) = FormatDecimal(ActualCurrentSubQty1, 2)
                                I = I + 1
                            End If

                            If ReportFilters(7) = "Y" AndAlso IsDBNull(RsTemp.Fields("tlsqty1").Value) Then
                                I = I + 2
                            ElseIf ReportFilters(7) = "Y" Then
                                strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlsqty1").Value, 2)
                                I = I + 1
                                strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlsqty1").Value * ActualCurrentSubQty1, 2)
                                If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                                Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlsqty1").Value * ActualCurrentSubQty1), 2)
                                I = I + 1
                            End If
                        End If


                    Else
                        ' Single-block modes use the ...1 balance set and the qty1, tlqty1 and
                        ' unit columns.
                        strArr(I) = RsTemp.Fields("unit").Value
                        I = I + 1

                        strArr(I) = ""
                        I = I + 1

                        If RsTemp.Fields("qty1").Value < 0 Then
                            strArr(I) = FormatDecimal(RsTemp.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("qty1").Value * -1), 2)
                            I = I + 1
                        Else
                            strArr(I) = FormatDecimal(RsTemp.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("qty1").Value), 2)
                            I = I + 1
                        End If

                        ' A missing method=1 total counts as 0, so the first balance is then just
                        ' that row's adjustment.
                        If IsDBNull(RsTemp.Fields("tlqty1").Value) Then
                            ActualDueQty1 = 0
                        Else
                            ActualDueQty1 = RsTemp.Fields("tlqty1").Value
                        End If
                        ' Example: tlqty1 50 and first row qty1 -10 give a balance of 40; a second
                        ' row of -15 gives 25 and shows 25.00 as pending.
                        If TotalDueQty1 = 0 Then
                            ActualCurrentQty1 = ActualDueQty1 + RsTemp.Fields("qty1").Value
                            TotalDueQty1 = 1
                        Else
                            TotalCurrent1 = ActualCurrentQty1 + RsTemp.Fields("qty1").Value
                            ActualCurrentQty1 = TotalCurrent1
                        End If

                        If ActualCurrentQty1 < 0 Then
                            strArr(I) = FormatDecimal(ActualCurrentQty1 * -1, 2)
                            I = I + 1
                        Else
                            strArr(I) = FormatDecimal(ActualCurrentQty1, 2)
                            I = I + 1
                        End If

                        ' With tlqty1 missing, price and amount are skipped rather than computed,
                        ' leaving both cells blank.
                        If ReportFilters(7) = "Y" AndAlso IsDBNull(RsTemp.Fields("tlqty1").Value) Then
                            I = I + 2
                        ElseIf ReportFilters(7) = "Y" Then
                            strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlqty1").Value, 2)
                            I = I + 1
                            strArr(I) = FormatDecimal(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlqty1").Value * ActualCurrentQty1, 2)
                            If Len(Trim(Throw_Total_Footer(I))) = 0 Then Throw_Total_Footer(I) = 0
                            Throw_Total_Footer(I) = FormatDecimal(CDbl(Throw_Total_Footer(I)) + CDbl(RsTemp.Fields("tlamt").Value / RsTemp.Fields("tlqty1").Value * ActualCurrentQty1), 2)
                            I = I + 1
                        End If
                    End If
                    ' Built and tagged the same way as method=1 rows, so anything reading the Tag
                    ' handles both kinds of row alike.
                    Dim LvItem As System.Windows.Forms.ListViewItem
                    LvItem = New System.Windows.Forms.ListViewItem(strArr)
                    LvItem.Tag = RsTemp.Fields("vchcode").Value & ";" & RsTemp.Fields("series").Value & ";" & RsTemp.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LvItem)
                End If
                ' Advanced only after the item is added; an early Exit Do on abort leaves the
                ' remaining rows unlisted.
                RsTemp.MoveNext()
            Loop
            Finally
                ' Runs whether the loop ends normally, exits on abort or throws. With no Catch, an
                ' exception still propagates and skips the display settings and end-of-run flags
                ' below.
                If RsTemp IsNot Nothing AndAlso RsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then RsTemp.Close()
            End Try
            ' Display settings are applied after the fill, so the columns show as a grid with
            ' whole-row selection.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Sets the same end state as the short path at the top, so both paths leave the flags
            ' and progress bar alike.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing or DBNull into an empty string; each single quote is then
    ''' doubled so the value can sit between quotes in SQL, for example it's becomes it''s.
    ''' </summary>
    Private Shared Function SqlTextLiteral(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function
End Class
