' Builds a pending-balance report for one item in a ListView. Opening lines (method 1) of an
' indent or sale quotation voucher type are listed with their quantity and value. Adjustment lines
' (method 2) that match the same item, MC, bin, party, reference and five parameters are listed
' with the adjusted quantity and a running pending balance. All data comes from one UNION ALL
' query built as text from ReportFilters, run through AppGlobals.RunSqlQueryReturn and read row by
' row. Column totals go into the caller's Throw_Total_Footer by column index, so the columns added
' before the loop and the cells filled inside it must stay aligned.
Partial Public Class MixReport3
    ''' <summary>
    ''' Every argument is passed ByRef, but ReportReload is the only one reassigned; the others are
    ''' controls and arrays whose contents are changed in place. ReportFilters is read by position:
    ''' 0 party, 1 reference number, 2 item, 3 and 4 the date range, 5 the date kind, 6 the unit
    ''' mode, 7 the price switch, 8 the reference code, 9 the record type, 10 MC, 11 bin, and 12 to
    ''' 16 the five parameter codes. The header and footer labels and Throw_Total_Footer are shared
    ''' with ResetFooterAllLabels, which clears them before each build.
    ''' </summary>
    Sub loadSaleQuotationItemParaWiseOpenDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Integer
        ' Voucher type of the opening lines, taken from ReportFilters(9): 31 in the indent branch
        ' and 26 in the sale quotation branch. It is placed in every vchtype in(...) clause of
        ' both halves of the query.
        Dim VchOpening As Long
        ' Party code matched against partycode in the outer filter of both halves. It stays 0 when
        ' ReportFilters(9) is neither 10 nor 1.
        Dim PartyCode As Long

        Dim VchSales As Long
        Dim VchSalesReturn As Long
        ' Whole SQL text, built by appending pieces. The select lists of the two halves must keep
        ' the same column count and order for UNION ALL to accept them.
        Dim VchFilter As String
        Dim tmpRs As ADODB.Recordset
        ' Index of the next cell in tmps for the current row. It is reset to 0 at the start of
        ' every row and moves up once per cell, so it always equals the ListView column being
        ' filled and the Throw_Total_Footer slot for that column.
        Dim tmpCount As Integer
        Dim ListItem As ListViewItem
        ' Cells of one ListView row. The array is sized once to 41 slots, more than the 21 columns
        ' of the widest layout.
        Dim tmps() As String
        ' stkbal, stkblnc, stkbalalt and stkbalsub are first-row flags. Each is 0 until the first
        ' adjustment row seeds its running balance from the opening total, and 1 afterwards, so
        ' later rows add to the carried balance instead.
        Dim stkbal As Double
        Dim stkblnc As Double
        Dim tmpBalRate As Double
        Dim tmpbalamount As Double
        Dim tmpbalrate1 As Double
        Dim tmpbalrate2 As Double
        Dim tmpbalrate3 As Double
        Dim tmpbalrate4 As Double
        ' Running main pending balance in the All mode. The alternate balance is kept in
        ' tmpbalrate4, the sub balance in tmpbalrate2 and the single-unit balance in totalbalrate.
        Dim totalbalamount As Double
        Dim totalbalrate As Double
        Dim stkbalalt As Double
        Dim stkbalsub As Double
        Dim tmprate As Double
        Dim datefilter As String
        Dim tmppamount As Double
        ' Opening amount total (tlamt) of the current adjustment row as a positive number. It is
        ' the base for every adjustment-row price and pending value.
        Dim tlamount As Double
        Dim sqlRefNo As String
        Dim sqlPara1 As String
        Dim sqlPara2 As String
        Dim sqlPara3 As String
        Dim sqlPara4 As String
        Dim sqlPara5 As String
        Dim sqlRefCode As String
        Dim sqlRecType As String
        ' When RefreshReport is ticked and a report has already been loaded, the list keeps its
        ' current rows. Only the end-of-report state is restored: both globals are set True, the
        ' progress bar is hidden and pending UI messages are processed.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so a following call with RefreshReport ticked takes the branch
            ' above and keeps this output instead of rebuilding it.
            ReportReload = True
            ' Record type 10 or 1 chooses the heading, the opening voucher type and the master
            ' group used to look up the party name. Any other value leaves VchOpening and
            ' PartyCode at 0 and the heading unchanged.
            If ReportFilters(9) = 10 Then
                LableHading.Text = "Pending Indent Details"
                VchOpening = 31
                PartyCode = AppGlobals.MasterName2Code(ReportFilters(0), 11)
            ElseIf ReportFilters(9) = 1 Then
                LableHading.Text = "Pending Sale Quotation Details"
                VchOpening = 26
                PartyCode = AppGlobals.MasterName2Code(ReportFilters(0), 2)           'Party Code
            End If
            ' Old rows, columns and footer labels are cleared first, because every build adds its
            ' columns anew and sums its totals into Throw_Total_Footer from scratch.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ResetFooterAllLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetFooterAllLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns are the same in every layout. In the loop they are filled
            ' from tmps(0) to tmps(4).
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

            ' All shows the main, alternate and sub quantities side by side. When ReportFilters(7)
            ' is Y, the columns are 5 to 9 for main (unit, qty, adj., pending, price), 10 to 14
            ' for alternate, and 15 to 20 for sub plus Amount. Without Y they are 5 to 8, 9 to 12
            ' and 13 to 16. The loop fills tmps in exactly this order.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then

                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode gets a single group of unit, qty, adj. and pending in
                ' columns 5 to 8. When ReportFilters(7) is Y, price and amount follow in columns 9
                ' and 10.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then

                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The header dates use the company's alternate date text when its date type is
            ' AltDateType, and dd-MM-yyyy otherwise. Both paths parse ReportFilters(3) and (4)
            ' with CDate, which throws if either is not a valid date.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header2.Text = "From : " & AltDateText(CDate(ReportFilters(3))) & " To : " & AltDateText(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' The parameter filters arrive as codes and are shown as names through
            ' MasterParameterCode2Name. The bin name appears in the header only when
            ' CommonCfg.EnableBin is on.
            If CommonCfg.EnableBin Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & AppGlobals.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & AppGlobals.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & AppGlobals.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & AppGlobals.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & AppGlobals.MasterParameterCode2Name(ReportFilters(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" & AppGlobals.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & AppGlobals.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & AppGlobals.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & AppGlobals.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & AppGlobals.MasterParameterCode2Name(ReportFilters(16)) & ""
            End If
            ' Item and MC are shown exactly as entered in ReportFilters, with no lookup.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)


            ReDim tmps(40)
            tmpCount = -1
            ' datefilter is added to the correlated sub-selects so that each sum covers only lines
            ' in the same range as the outer rows. Due compares duedate and any other value
            ' compares dated. Both ends of the range are inclusive.
            If ReportFilters(5) = "Due" Then
                datefilter = " and ip.duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                datefilter = " and ip.dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Each single quote in these text filters is doubled because the values sit between
            ' quotes in the SQL. A reference number such as AB'12 is written as AB''12 and still
            ' matches the stored value.
            sqlRefNo = CStr(ReportFilters(1) & "").Replace("'", "''")
            sqlPara1 = CStr(ReportFilters(12) & "").Replace("'", "''")
            sqlPara2 = CStr(ReportFilters(13) & "").Replace("'", "''")
            sqlPara3 = CStr(ReportFilters(14) & "").Replace("'", "''")
            sqlPara4 = CStr(ReportFilters(15) & "").Replace("'", "''")
            sqlPara5 = CStr(ReportFilters(16) & "").Replace("'", "''")
            ' The reference code and record type go into the SQL without quotes, so they are
            ' passed through CLng first. A non-numeric value throws here, before any query text is
            ' built.
            sqlRefCode = CStr(CLng(ReportFilters(8)))
            sqlRecType = CStr(CLng(ReportFilters(9)))
            ' Both halves start with this shared select list. Series, item name and party name
            ' come from correlated sub-selects on tran1 and master1, keyed by the row's own
            ' vchcode, itemcode and partycode.
            VchFilter = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            VchFilter = VchFilter + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' The opening sub-selects are tied to the outer row's vchcode, itemsrno and srno.
                ' They sum the method=1 opening line for this item, MC, bin, refcode, rectype and
                ' parameter set inside the date range, so every opening row shows the figure of
                ' its own line. The tl and p columns are constant 0 in this half only so
                ' its shape matches the second half.
                VchFilter = VchFilter & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit names take two lookups: the item's master row (mastertype 6) holds a unit
                ' code in v1, v4 or v8, and master1 is searched again to turn that code into a
                ' name.
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                VchFilter = VchFilter & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as aqty1,0 as tlaqty1,0 as paqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                VchFilter = VchFilter & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as sqty1,0 as tlsqty1,0 as psqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes name the chosen quantity and unit qty1 and unit, so the
                ' loop reads the same pair of fields whichever mode was picked. Main uses Mainqty
                ' with v1, Alternate uses AltQty with v4, and Sub uses SubQty with v8. These are
                ' the same pairs that All uses for its three groups.
                VchFilter = VchFilter & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as qty1,0 as tlqty1,0 as pqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                VchFilter = VchFilter & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as qty1,0 as tlqty1,0 as pqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                VchFilter = VchFilter & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as qty1,0 as tlqty1,0 as pqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If



            ' amt is the opening line's own amount, which the loop turns into a positive base for
            ' price and amount. tlamt is 0 in this half because opening rows carry no running
            ' balance.
            VchFilter = VchFilter & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as amt,0 as tlamt"
            ' The outer rows of the first half are opening lines only: method 1 of the chosen
            ' voucher type and record type, with dated or duedate inside the range, matching
            ' datefilter.
            If ReportFilters(5) = "Due" Then
                VchFilter = VchFilter & "  from vchitemref where  method=1 and rectype = " & sqlRecType & "  and vchtype in(" & VchOpening & ") and  duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                VchFilter = VchFilter & "  from vchitemref where  method=1 and rectype = " & sqlRecType & "  and vchtype in(" & VchOpening & ") and  dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item, MC and bin codes are looked up from their names on every build. The same MC
            ' and bin codes are repeated in each sub-select, so the outer rows and their sums
            ' cover the same lines.
            VchFilter = VchFilter & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & " "
            VchFilter = VchFilter & " and partycode = " & PartyCode & ""

            ' The reference number, reference code and all five parameters must match exactly,
            ' with no wildcard. Each report therefore shows one reference and one parameter
            ' combination.
            VchFilter = VchFilter & " and refno = '" & sqlRefNo & "' and refcode =" & sqlRefCode & "  and rectype = " & sqlRecType & " and para1='" & sqlPara1 & "' and para2='" & sqlPara2 & "' and para3='" & sqlPara3 & "' and para4='" & sqlPara4 & "' and para5='" & sqlPara5 & "' "
            ' Grouping by every identifying column, including vchcode, itemsrno and srno, gives
            ' one row per voucher line. The correlated sums are keyed on those same columns.
            VchFilter = VchFilter & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype"
            ' UNION ALL keeps every row from both halves. The method column later tells the loop
            ' which half a row came from.
            VchFilter = VchFilter & " union all "
            VchFilter = VchFilter & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            VchFilter = VchFilter + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' For an adjustment row, qty1 is the negated sum of the method=2 lines of the same
                ' voucher line, so the quantity arrives with its sign reversed and the loop flips it
                ' back. The tl column repeats the opening total from the first half, which gives
                ' every adjustment row the starting balance it needs.
                VchFilter = VchFilter & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as mqty1,"
                ' This sub-select has no vchcode, itemsrno or srno condition. When several opening
                ' lines fall inside the range, their main quantities are added together into one
                ' starting figure.
                VchFilter = VchFilter & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlmqty1,"
                VchFilter = VchFilter & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & " and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' " & datefilter & ") as pmqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                VchFilter = VchFilter & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as aqty1,"
                VchFilter = VchFilter & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlaqty1,"
                VchFilter = VchFilter & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & " and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' " & datefilter & ") as paqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                VchFilter = VchFilter & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as sqty1,"
                VchFilter = VchFilter & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlsqty1,"
                VchFilter = VchFilter & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & " and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' " & datefilter & ") as psqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                VchFilter = VchFilter & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as qty1,"
                VchFilter = VchFilter & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlqty1,"
                VchFilter = VchFilter & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & " and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' " & datefilter & ") as pqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                VchFilter = VchFilter & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as qty1,"
                VchFilter = VchFilter & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlqty1,"
                VchFilter = VchFilter & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & " and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' " & datefilter & ") as pqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                VchFilter = VchFilter & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as qty1,"
                VchFilter = VchFilter & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlqty1,"
                VchFilter = VchFilter & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & " and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' " & datefilter & ") as pqty1,"
                VchFilter = VchFilter & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            VchFilter = VchFilter & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=2 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as amt,"
            ' Adjustment rows are priced from tlamt, the opening amount total over the range,
            ' rather than from the adjustment line's own amount.
            VchFilter = VchFilter & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchOpening & ")  and ip.rectype = " & sqlRecType & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and ip.bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & "  and ip.vchtype<>0     and ip.refcode=" & sqlRefCode & "  and ip.method=1 " & datefilter & "  and ip.para1='" & sqlPara1 & "' and ip.para2='" & sqlPara2 & "' and ip.para3='" & sqlPara3 & "' and ip.para4='" & sqlPara4 & "' and ip.para5='" & sqlPara5 & "' ) as tlamt"

            ' The outer rows of the second half are method 2 lines of any voucher type. Only the
            ' record type, the date range and the filters below tie them to the opening lines.
            If ReportFilters(5) = "Due" Then
                VchFilter = VchFilter & "  from vchitemref where method=2 and rectype = " & sqlRecType & " and  duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                VchFilter = VchFilter & "  from vchitemref where method=2 and rectype = " & sqlRecType & " and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            VchFilter = VchFilter & " and itemcode = " & AppGlobals.MasterName2Code(ReportFilters(2), 6) & " and mccode = " & AppGlobals.MasterName2Code(ReportFilters(10), 11) & " and bincode=" & AppGlobals.MasterName2Code(ReportFilters(11), 130) & " "

            ' Unlike the first half, the five parameter conditions come before the reference
            ' conditions here. The set of conditions is the same, so both halves select lines for
            ' the same party and parameters.
            VchFilter = VchFilter & " and partycode = " & PartyCode & " and para1='" & sqlPara1 & "' and para2='" & sqlPara2 & "' and para3='" & sqlPara3 & "' and para4='" & sqlPara4 & "' and para5='" & sqlPara5 & "'"
            VchFilter = VchFilter & " and refno = '" & sqlRefNo & "' and refcode =" & sqlRefCode & "  and rectype = " & sqlRecType & ""
            ' The ORDER BY applies to the whole union, so opening and adjustment rows are
            ' interleaved by date, voucher and line. The running balances depend on this order,
            ' because each adjustment row adds to whatever the earlier rows left.
            VchFilter = VchFilter & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype order by dated,vchcode,itemsrno,srno,refcode"


            ' All accumulators start at zero on each build. The running balances are not reset per
            ' voucher, so one balance runs through every adjustment row of the report.
            stkbal = 0
            stkblnc = 0
            tmpBalRate = 0
            tmpbalamount = 0
            tmpbalrate1 = 0
            tmpbalrate2 = 0
            tmpbalrate3 = 0
            tmpbalrate4 = 0
            totalbalamount = 0
            totalbalrate = 0
            stkbalalt = 0
            stkbalsub = 0
            tmprate = 0
            tmppamount = 0
            tlamount = 0

            tmpRs = New ADODB.Recordset
            ' The New Recordset is replaced by the one RunSqlQueryReturn returns. The loop uses
            ' its RecordCount for progress and writes the flipped quantities back into its current
            ' record.
            tmpRs = AppGlobals.RunSqlQueryReturn(VchFilter, 1)
            i = 1


            Do Until tmpRs.EOF
                ' reportAbort is checked before every row. If it is True, the loop stops and
                ' leaves the rows already added in the list. This method itself only ever sets it
                ' to True.
                If AppGlobals.reportAbort Then Exit Do
                ' Progress is the share of rows reached so far. With 4 rows the bar reads 25, 50,
                ' 75 and 100, because i starts at 1 and is raised after each reading.
                PrgressBar.Value = (i / tmpRs.RecordCount) * 100
                i += 1
                ' Slots 0 to 37 are blanked for every row because tmps is reused. A cell this row
                ' leaves empty, such as a price with no opening quantity, must not show the
                ' previous row's value.
                tmps(0) = ""
                tmps(1) = ""
                tmps(2) = ""
                tmps(3) = ""
                tmps(4) = ""
                tmps(5) = ""
                tmps(6) = ""
                tmps(7) = ""
                tmps(8) = ""
                tmps(9) = ""
                tmps(10) = ""
                tmps(11) = ""
                tmps(12) = ""
                tmps(13) = ""
                tmps(14) = ""
                tmps(15) = ""
                tmps(16) = ""
                tmps(17) = ""
                tmps(18) = ""
                tmps(19) = ""
                tmps(20) = ""
                tmps(21) = ""
                tmps(22) = ""
                tmps(23) = ""
                tmps(24) = ""
                tmps(25) = ""
                tmps(26) = ""
                tmps(27) = ""
                tmps(28) = ""
                tmps(29) = ""
                tmps(30) = ""
                tmps(31) = ""
                tmps(32) = ""
                tmps(33) = ""
                tmps(34) = ""
                tmps(35) = ""
                tmps(36) = ""
                tmps(37) = ""

                ' Every row is filled from column 0, and tmpCount moves up once per cell, blanks
                ' included, so cells never shift between rows.
                tmpCount = 0
                ' Method 1 rows are opening lines from the first half. Every other row is an
                ' adjustment line from the second half.
                If tmpRs("method").Value = 1 Then

                    ' tmprate holds the opening line's amount as a positive number, or 0 when the
                    ' amount is null. For example, an amt of -2500 gives 2500.
                    If IsDBNull(tmpRs("amt").Value) Then
                        tmprate = 0
                    Else
                        If tmpRs("amt").Value < 0 Then
                            tmprate = tmpRs("amt").Value * -1
                        Else
                            tmprate = tmpRs("amt").Value
                        End If
                    End If
                    tmps(tmpCount) = tmpRs("refno").Value
                    tmpCount = tmpCount + 1
                    tmps(tmpCount) = Format(tmpRs("dated").Value, "dd-MM-yyyy")
                    tmpCount = tmpCount + 1
                    ' A negative vchcode shows the reference number in the Vch. No. column instead
                    ' of vchno.
                    If tmpRs("vchcode").Value < 0 Then
                        tmps(tmpCount) = Trim(tmpRs("refno").Value)
                        tmpCount = tmpCount + 1
                    Else
                        tmps(tmpCount) = Trim(tmpRs("vchno").Value)
                        tmpCount = tmpCount + 1
                    End If
                    tmps(tmpCount) = AppGlobals.Vchtype2ShortName(tmpRs("vchtype").Value)
                    tmpCount = tmpCount + 1
                    tmps(tmpCount) = tmpRs("pname").Value
                    tmpCount = tmpCount + 1
                    ' Opening rows fill only the quantity cell of each group and leave adj. and
                    ' pending blank. The opening quantity is added to that column's footer total.
                    If ReportFilters(6) = "All" Then
                        tmps(tmpCount) = tmpRs("munit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = RoundText(tmpRs("mqty1").Value, 2)

                        ' Footer slots hold text. An empty slot is set to 0 before its first
                        ' addition so CDbl can read it, and each new sum is rounded to 2 places
                        ' through RoundText.
                        If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                            Throw_Total_Footer(tmpCount) = 0
                        End If
                        Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("mqty1").Value), 2)
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If ReportFilters(7) = "Y" Then
                            ' The main price is the line amount divided by its own main quantity.
                            ' For example, 2500 over 50 gives 50.00. The alternate and sub prices
                            ' below divide the same amount by their own quantities.
                            tmps(tmpCount) = RoundText(tmprate / tmpRs("mqty1").Value, 2)
                            tmpCount = tmpCount + 1
                        End If
                        tmps(tmpCount) = tmpRs("aunit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = RoundText(tmpRs("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                            Throw_Total_Footer(tmpCount) = 0
                        End If
                        Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("aqty1").Value), 2)
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If ReportFilters(7) = "Y" Then
                            tmps(tmpCount) = RoundText(tmprate / tmpRs("aqty1").Value, 2)
                            tmpCount = tmpCount + 1
                        End If
                        tmps(tmpCount) = tmpRs("sunit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = RoundText(tmpRs("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                            Throw_Total_Footer(tmpCount) = 0
                        End If
                        Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("sqty1").Value), 2)
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If ReportFilters(7) = "Y" Then
                            tmps(tmpCount) = RoundText(tmprate / tmpRs("sqty1").Value, 2)
                            tmpCount = tmpCount + 1
                            ' The Amount cell is the last cell of the row. It shows the line's
                            ' positive amount and adds it to the footer. Adjustment rows add their
                            ' pending value to this same footer slot.
                            tmps(tmpCount) = RoundText(tmprate, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(Throw_Total_Footer(tmpCount) + tmprate, 2)
                            tmpCount = tmpCount + 1
                        End If
                    Else

                        ' Single-unit opening rows follow the same pattern using qty1 and unit.
                        ' Price and amount are added only when ReportFilters(7) is Y.
                        tmps(tmpCount) = tmpRs("unit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = RoundText(tmpRs("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                            Throw_Total_Footer(tmpCount) = 0
                        End If
                        Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("qty1").Value), 2)
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If ReportFilters(7) = "Y" Then
                            tmps(tmpCount) = RoundText(tmprate / tmpRs("qty1").Value, 2)
                            tmpCount = tmpCount + 1
                            tmps(tmpCount) = RoundText(tmprate, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(Throw_Total_Footer(tmpCount) + tmprate, 2)
                            tmpCount = tmpCount + 1
                        End If
                    End If

                    ' The ListViewItem takes tmps(0) as its text and the later slots as its
                    ' sub-items.
                    ListItem = New ListViewItem(tmps)
                    ' The tag joins vchcode, series and vchtype with semicolons and ends with a
                    ' trailing semicolon, for code that reads the selected row.
                    ListItem.Tag = tmpRs("vchcode").Value & ";" & tmpRs("series").Value & ";" & tmpRs("vchtype").Value & ";"
                    MastList.Items.Add(ListItem)
                Else
                    ' tlamount is the opening amount total as a positive number, or 0 when there
                    ' is none. It is the base for every price and value on this row.
                    If IsDBNull(tmpRs("tlamt").Value) Then
                        tlamount = 0
                    Else
                        If tmpRs("tlamt").Value < 0 Then
                            tlamount = tmpRs("tlamt").Value * -1
                        Else
                            tlamount = tmpRs("tlamt").Value
                        End If
                    End If


                    ' Adjustment rows use the same first five columns as opening rows.
                    tmps(tmpCount) = tmpRs("refno").Value
                    tmpCount = tmpCount + 1
                    tmps(tmpCount) = Format(tmpRs("dated").Value, "dd-MM-yyyy")
                    tmpCount = tmpCount + 1
                    If tmpRs("vchcode").Value < 0 Then
                        tmps(tmpCount) = Trim(tmpRs("refno").Value)
                        tmpCount = tmpCount + 1
                    Else
                        tmps(tmpCount) = Trim(tmpRs("vchno").Value)
                        tmpCount = tmpCount + 1
                    End If
                    tmps(tmpCount) = AppGlobals.Vchtype2ShortName(tmpRs("vchtype").Value)
                    tmpCount = tmpCount + 1
                    tmps(tmpCount) = tmpRs("pname").Value
                    tmpCount = tmpCount + 1

                    If ReportFilters(6) = "All" Then
                        tmps(tmpCount) = tmpRs("munit").Value
                        tmpCount = tmpCount + 1
                        ' The Qty cell stays blank. The adjusted quantity goes into the Adj.
                        ' column and is shown and totalled as a positive number, whatever its
                        ' sign.
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If tmpRs("mqty1").Value < 0 Then
                            tmps(tmpCount) = RoundText(tmpRs("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("mqty1").Value * -1), 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(tmpRs("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("mqty1").Value), 2)
                            tmpCount = tmpCount + 1
                        End If

                        ' tmpbalamount takes the opening main total, or 0 if no opening line
                        ' matched. It is used only to seed the balance on the first adjustment
                        ' row.
                        If IsDBNull(tmpRs("tlmqty1").Value) Then
                            tmpbalamount = 0
                        Else
                            tmpbalamount = tmpRs("tlmqty1").Value
                        End If

                        ' The flipped value is written back into the current record and read from
                        ' there below. The balance therefore adds the raw method 2 sum.
                        tmpRs("mqty1").Value = tmpRs("mqty1").Value * -1

                        ' The first adjustment row sets the balance to the opening total plus the
                        ' flipped quantity, and later rows add to the carried balance. Example:
                        ' with an opening total of 100 and method 2 sums of -30 and then -50,
                        ' mqty1 arrives as 30 and then 50, Adj. shows 30 and 50, and Pending shows
                        ' 70 and then 20.
                        If stkbal = 0 Then
                            totalbalamount = tmpbalamount + tmpRs("mqty1").Value
                            stkbal = 1
                        Else
                            tmppamount = totalbalamount + tmpRs("mqty1").Value
                            totalbalamount = tmppamount
                        End If

                        ' Pending is shown without its sign, so a balance of -15 displays as 15.
                        ' totalbalamount keeps the sign for the next row and for the value below.
                        If totalbalamount < 0 Then
                            tmps(tmpCount) = RoundText(totalbalamount * -1, 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(totalbalamount, 2)
                            tmpCount = tmpCount + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The adjustment price is the opening amount divided by the opening
                            ' main quantity, not the adjustment line's own rate. If no opening
                            ' quantity matched, the cell stays blank but still takes its column.
                            If Not IsDBNull(tmpRs("tlmqty1").Value) Then tmps(tmpCount) = RoundText(tlamount / tmpRs("tlmqty1").Value, 2)
                            tmpCount = tmpCount + 1
                        End If

                        tmps(tmpCount) = tmpRs("aunit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If tmpRs("aqty1").Value < 0 Then
                            tmps(tmpCount) = RoundText(tmpRs("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("aqty1").Value * -1), 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(tmpRs("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("aqty1").Value), 2)
                            tmpCount = tmpCount + 1
                        End If
                        ' The alternate group repeats the main steps with its own opening total
                        ' tlaqty1. Its balance is kept in tmpbalrate4 and seeded once, under the
                        ' stkbalalt flag.
                        If IsDBNull(tmpRs("tlaqty1").Value) Then
                            tmpbalrate1 = 0
                        Else
                            tmpbalrate1 = tmpRs("tlaqty1").Value
                        End If

                        tmpRs("aqty1").Value = tmpRs("aqty1").Value * -1


                        If stkbalalt = 0 Then
                            tmpbalrate4 = tmpbalrate1 + tmpRs("aqty1").Value
                            stkbalalt = 1
                        Else
                            tmppamount = tmpbalrate4 + tmpRs("aqty1").Value
                            tmpbalrate4 = tmppamount
                        End If
                        If tmpbalrate4 < 0 Then
                            tmps(tmpCount) = RoundText(tmpbalrate4 * -1, 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(tmpbalrate4, 2)
                            tmpCount = tmpCount + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmpRs("tlaqty1").Value) Then tmps(tmpCount) = RoundText(tlamount / tmpRs("tlaqty1").Value, 2)
                            tmpCount = tmpCount + 1
                        End If

                        tmps(tmpCount) = tmpRs("sunit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If tmpRs("sqty1").Value < 0 Then
                            tmps(tmpCount) = RoundText(tmpRs("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("sqty1").Value * -1), 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(tmpRs("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("sqty1").Value), 2)
                            tmpCount = tmpCount + 1
                        End If

                        ' The sub group repeats them again. The opening total tlsqty1 passes
                        ' through tmpbalrate3 to seed the balance tmpbalrate2 on the first row,
                        ' under the stkbalsub flag.
                        If IsDBNull(tmpRs("tlsqty1").Value) Then
                            tmpbalrate3 = 0
                        Else
                            tmpbalrate3 = tmpRs("tlsqty1").Value
                        End If
                        tmpRs("sqty1").Value = tmpRs("sqty1").Value * -1

                        If stkbalsub = 0 Then
                            tmpbalrate2 = tmpbalrate3 + tmpRs("sqty1").Value
                            stkbalsub = 1
                        Else
                            tmppamount = tmpbalrate2 + tmpRs("sqty1").Value
                            tmpbalrate2 = tmppamount
                        End If
                        If tmpbalrate2 < 0 Then
                            tmps(tmpCount) = RoundText(tmpbalrate2 * -1, 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(tmpbalrate2, 2)
                            tmpCount = tmpCount + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmpRs("tlsqty1").Value) Then tmps(tmpCount) = RoundText(tlamount / tmpRs("tlsqty1").Value, 2)
                            tmpCount = tmpCount + 1
                        End If
                        ' The pending value is the opening rate multiplied by the main pending
                        ' balance. Example: an opening amount of 5000 over 100 units with a
                        ' balance of 20 shows 1000.00, which is added to the Amount footer. Only
                        ' the main balance is valued here.
                        If Not IsDBNull(tmpRs("tlmqty1").Value) Then tmps(tmpCount) = RoundText(tlamount / tmpRs("tlmqty1").Value * totalbalamount, 2)
                        If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                            Throw_Total_Footer(tmpCount) = 0
                        End If
                        If Not IsDBNull(tmpRs("tlmqty1").Value) Then Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tlamount / tmpRs("tlmqty1").Value * totalbalamount), 2)
                        tmpCount = tmpCount + 1
                    Else

                        ' Single-unit adjustment rows work like the main group above, using
                        ' tlqty1, the carried balance totalbalrate and the stkblnc flag.
                        tmps(tmpCount) = tmpRs("unit").Value
                        tmpCount = tmpCount + 1
                        tmps(tmpCount) = ""
                        tmpCount = tmpCount + 1
                        If tmpRs("qty1").Value < 0 Then
                            tmps(tmpCount) = RoundText(tmpRs("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("qty1").Value * -1), 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(tmpRs("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tmpRs("qty1").Value), 2)
                            tmpCount = tmpCount + 1
                        End If

                        If IsDBNull(tmpRs("tlqty1").Value) Then
                            tmpBalRate = 0
                        Else
                            tmpBalRate = tmpRs("tlqty1").Value
                        End If
                        tmpRs("qty1").Value = tmpRs("qty1").Value * -1

                        ' totalbalrate is carried across all adjustment rows in query order, just
                        ' as totalbalamount is in the All mode.
                        If stkblnc = 0 Then
                            totalbalrate = tmpBalRate + tmpRs("qty1").Value
                            stkblnc = 1
                        Else
                            tmppamount = totalbalrate + tmpRs("qty1").Value
                            totalbalrate = tmppamount
                        End If
                        If totalbalrate < 0 Then
                            tmps(tmpCount) = RoundText(totalbalrate * -1, 2)
                            tmpCount = tmpCount + 1
                        Else
                            tmps(tmpCount) = RoundText(totalbalrate, 2)
                            tmpCount = tmpCount + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmpRs("tlqty1").Value) Then tmps(tmpCount) = RoundText(tlamount / tmpRs("tlqty1").Value, 2)
                            tmpCount = tmpCount + 1
                            ' The value cell is the opening rate multiplied by the signed pending
                            ' balance, and it is also summed into the footer. When tlqty1 is null
                            ' the cell stays blank, but an empty footer slot is still set to 0.
                            If Not IsDBNull(tmpRs("tlqty1").Value) Then tmps(tmpCount) = RoundText(tlamount / tmpRs("tlqty1").Value * totalbalrate, 2)
                            If Len(Trim(Throw_Total_Footer(tmpCount))) = 0 Then
                                Throw_Total_Footer(tmpCount) = 0
                            End If
                            If Not IsDBNull(tmpRs("tlqty1").Value) Then Throw_Total_Footer(tmpCount) = RoundText(CDbl(Throw_Total_Footer(tmpCount)) + CDbl(tlamount / tmpRs("tlqty1").Value * totalbalrate), 2)
                            tmpCount = tmpCount + 1
                        End If
                    End If
                    ' The row is added even when its balance has reached zero, so fully adjusted
                    ' lines still appear in the list.
                    ListItem = New ListViewItem(tmps)
                    ListItem.Tag = tmpRs("vchcode").Value & ";" & tmpRs("series").Value & ";" & tmpRs("vchtype").Value & ";"
                    MastList.Items.Add(ListItem)
                End If

                tmpRs.MoveNext()
            Loop
            ' The recordset is closed once all rows have been read or the loop has been aborted.
            ' The list display settings are applied only after filling.
            tmpRs.Close()
            ' Details view is needed for the columns and sub-items to be displayed.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' The end state matches the refresh branch at the top: both globals are True and the
            ' progress bar is hidden, with DoEvents letting the form repaint.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If

    End Sub
End Class
