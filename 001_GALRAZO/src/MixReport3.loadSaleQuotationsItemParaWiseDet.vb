' Builds a ListView report that follows one reference number for one item and party through its
' method 1 rows and its method 2 adjustment rows. One SQL string unions the method 1 rows of the
' chosen vchtype with method 2 rows that carry the same refno, refcode, item, MC, bin and five
' parameters, all in date order. The loop writes each method 1 row as quantity, price and amount,
' and each adjustment row as the adjusted quantity plus a running pending balance. Column totals
' are added into Throw_Total_Footer by column index. SqlQuoteText escapes every text value placed
' inside quotes in that SQL.
Partial Public Class MixReport3

    ''' <summary>
    ''' Every parameter is ByRef, but only ReportReload is reassigned, so its True value reaches the
    ''' caller. ReportFilters is read by position: 0 party, 1 refno, 2 item, 3 and 4 the date range,
    ''' 5 the date field choice, 6 the unit mode, 7 the price flag, 8 refcode, 9 rectype, 10 MC, 11
    ''' bin, and 12 to 16 the five parameters. Throw_Total_Footer needs at least as many slots as
    ''' the report has columns, because totals are stored at the column index.
    ''' </summary>
    Sub loadSaleQuotationsItemParaWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Integer
        Dim title As Long
        Dim tmpPartyCode As Long
        ' A second call with RefreshReport ticked and ReportReload already True does no work. It
        ' leaves the list as it is, sets the same globals as the end of a full run, hides the
        ' progress bar and pumps messages so the hidden bar is painted.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' This is set before anything else, so the next call with RefreshReport ticked takes the
        ' early exit above.
        ReportReload = True
        ' Rectype 10 or 1 picks the heading, the vchtype kept in title, and the master type used
        ' to turn the party name into a code. For any other rectype, title and tmpPartyCode stay 0
        ' and the heading keeps its old text.
        If ReportFilters(9) = 10 Then
            LableHading.Text = "Pending Indent Details"
            title = 31
            ' The party name in filter 0 becomes the code that the outer WHERE of both union parts
            ' compares with partycode.
            tmpPartyCode = MasterData.MasterName2Code(ReportFilters(0), 11, 0)
        ElseIf ReportFilters(9) = 1 Then
            LableHading.Text = "Pending Sale Quotation Details"
            title = 26
            tmpPartyCode = MasterData.MasterName2Code(ReportFilters(0), 2, 0)
        End If
        ' Rows and columns are both removed because the column set depends on the unit mode, the
        ' price flag and the inventory settings, and it is rebuilt on each call.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The loop adds into Throw_Total_Footer and treats a blank slot as zero, so the array is
        ' passed to ClearLabel together with the labels before any row is added.
        Call ClearLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim i As Integer
        Call ClearLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The order of columns added here must match the order in which the loop fills rowData and
        ' Throw_Total_Footer, because both use the same running index i. Adding or moving a column
        ' needs the same change in both loop branches. The first five columns are shared by every
        ' mode.
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
        ' In All mode each enabled unit gets a unit, quantity, adjusted and pending block, with a
        ' Price column after each block when the price flag is Y. Only the sub-unit block adds an
        ' Amount column. With every unit enabled and Y, that makes 5 + 5 + 5 + 6 = 21 columns.
        If ReportFilters(6) = "All" Then
            MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
            End If
            ' A setting of -1 turns on the alternate unit block, and any other value leaves its
            ' columns out. The loop tests the same setting, so cells and headings stay aligned.
            If InventorySettings.AltQtyDecimal = -1 Then
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
            End If
            ' The sub-unit block follows the same -1 test, and it is the only place in All mode
            ' that adds an Amount column.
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
            ' The single-unit modes share one block. Its cells come from the query's unit and qty1
            ' columns, so the headings don't name the unit.
            MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Under the custom date type the From and To header uses evaluateOrCreateDateStr, and
        ' otherwise a fixed dd-MM-yyyy format. Both read filters 3 and 4, which also bound the
        ' query.
        If AppGlobals.Comp_CompanyDateType = CustomDateType Then
            Lbl_Header2.Text = "From : " & evaluateOrCreateDateStr(ReportFilters(3)) & " To : " & evaluateOrCreateDateStr(ReportFilters(4))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The bin name appears in the header only when bins are enabled, but the query filters on
        ' bincode either way.
        If InventorySettings.EnableBin Then
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
        Else
            Lbl_Header3.Text = "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
        End If
        ' Item and MC names are shown as given in the filters; the query turns them into codes
        ' separately.
        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
        ' rowData is reused for every row. The report never has more than 21 columns, so its 41
        ' slots leave room.
        Dim rowData(40) As String
        Dim rowIndex As Long = -1
        Dim tmp As String
        Dim qry As String
        Dim listItem As ListViewItem
        ' tm_gm, tmalt, contra and sa_q carry the pending balance from one adjustment row to the
        ' next: tm_gm for the single-unit mode, and the other three for the main, alternate and
        ' sub units of All mode. qtyFlag, mainFlag, altFlag and subFlag record whether each
        ' balance has been seeded. tml, tlmqty, tla_q and tlsa_q hold the current row's total
        ' quantity columns, and amt and tla_amt hold its amounts.
        Dim tm_gm As Double
        Dim qtyFlag As Double
        Dim tmg_m As Double
        Dim tml As Double
        Dim tla_amt As Double
        Dim amt As Double
        Dim tmalt As Double
        Dim mainFlag As Double
        Dim tmalt_c As Double
        Dim tlmqty As Double
        Dim contra As Double
        Dim altFlag As Double
        Dim ta_q_c As Double
        Dim tla_q As Double
        Dim sa_q As Double
        Dim subFlag As Double
        Dim sa_q_c As Double
        Dim tlsa_q As Double
        Dim tmaccode As Long
        Dim tmpvchcode As Long

        ' tmp is the date-range condition on the ip alias and is reused in every correlated
        ' subquery. With filter 5 set to Due the range applies to duedate, otherwise to dated. The
        ' outer WHERE of both union parts makes the same choice.
        If ReportFilters(5) = "Due" Then
            tmp = " and ip.duedate>=" & CDateToStringForSQl(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & CDateToStringForSQl(CDate(ReportFilters(4)), 0, False) & ""
        Else
            tmp = " and ip.dated>=" & CDateToStringForSQl(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & CDateToStringForSQl(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' The first union part reads method 1 rows of the vchtype in title. Series, item name and
        ' party name are looked up per row by scalar subqueries against tran1 and master1, so they
        ' don't need to appear in the GROUP BY.
        qry = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        qry = qry & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "All" Then
            ' This sum is correlated on the row's vchcode, itemsrno and srno, so each ordered row
            ' shows its own line's quantity under the item, MC, bin, refcode, rectype, title type,
            ' parameter and date conditions. The outer row meets every condition
            ' itself, so the sum always has at least one row. The zeros for tlmqty1 and pmqty1
            ' only hold the places the adjustment part fills.
            qry = qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as mqty1,0 as tlmqty1,0 as pmqty1,"
            ' Each unit name is read through the item's master1 row with mastertype 6. The aliases
            ' and branches pair v1 with munit and the Main mode, v4 with aunit and Alternate, and
            ' v8 with sunit and Sub.
            qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            qry = qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as aqty1,0 as tlaqty1,0 as paqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            qry = qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as sqty1,0 as tlsqty1,0 as psqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' In the single-unit modes the first part emits qty1, tlqty1, pqty1 and unit in the
            ' same positions as the adjustment part. UNION ALL matches columns by position, not by
            ' alias.
            qry = qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as qty1,0 as tlqty1,0 as pqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            qry = qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as qty1,0 as tlqty1,0 as pqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            qry = qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as qty1,0 as tlqty1,0 as pqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' amt is the line's summed amount under the same conditions as the quantity columns. The
        ' zero tlamt after it makes both union parts end with amt and tlamt.
        qry = qry & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as amt,0 as tlamt"
        ' The outer filter repeats the Due-or-dated choice made for tmp, but without the ip alias,
        ' because it applies to vchitemref itself.
        If ReportFilters(5) = "Due" Then
            qry = qry & "  from vchitemref where  method=1 and rectype = " & SqlNumber(ReportFilters(9)) & "  and vchtype in(" & title & ") and  duedate>=" & CDateToStringForSQl(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CDateToStringForSQl(CDate(ReportFilters(4)), 0, False) & ""
        Else
            qry = qry & "  from vchitemref where  method=1 and rectype = " & SqlNumber(ReportFilters(9)) & "  and vchtype in(" & title & ") and  dated>=" & CDateToStringForSQl(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CDateToStringForSQl(CDate(ReportFilters(4)), 0, False) & ""
        End If
        ' The item, MC and bin filters use the same name-to-code lookups as the subqueries, so the
        ' outer rows and their sums are restricted alike.
        qry = qry & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        ' Only the outer rows are filtered by party. The correlated sums reach the party through
        ' the row's vchcode, itemsrno and srno.
        qry = qry & " and partycode = " & tmpPartyCode & ""
        ' Limiting the rows to one refno and one refcode is what makes the report follow a single
        ' reference. The five parameter values are compared as quoted text escaped by
        ' SqlQuoteText.
        qry = qry & " and refno = '" & SqlQuoteText(ReportFilters(1)) & "' and refcode =" & SqlNumber(ReportFilters(8)) & "  and rectype = " & SqlNumber(ReportFilters(9)) & " and para1='" & SqlQuoteText(ReportFilters(12)) & "' and para2='" & SqlQuoteText(ReportFilters(13)) & "' and para3='" & SqlQuoteText(ReportFilters(14)) & "' and para4='" & SqlQuoteText(ReportFilters(15)) & "' and para5='" & SqlQuoteText(ReportFilters(16)) & "' "
        ' Rows that share every listed key come out once, and each group's sums are computed once.
        qry = qry & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype"

        ' Union all query: adjustment entries
        qry = qry & " union all "
        ' The second part has the same column layout but takes method 2 rows. Its outer WHERE has
        ' no vchtype in(title) limit, so adjustments of any voucher type against the reference are
        ' included.
        qry = qry & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
        qry = qry & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
        If ReportFilters(6) = "All" Then
            ' The adjusted quantity is summed only for this row's voucher line (ip.vchcode, ip.itemsrno, ip.srno) with method
            ' 2. It is then negated, so the column carries the opposite sign of what is stored.
            ' This sum has no vchtype in(title) limit.
            qry = qry & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as mqty1,"
            ' tlmqty1 is not tied to the row's vchcode, itemsrno or srno, nor to party or refno.
            ' It totals every method 1 main quantity of the item in title within the MC, bin,
            ' refcode, parameters and date range. It is therefore the same on every adjustment
            ' row, and the loop uses it as the starting balance and as the price divisor.
            qry = qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlmqty1,"
            ' pmqty1 sums this voucher's main quantity for the item over any method and any
            ' vchtype other than 0, and it fills the slot the first part holds with 0.
            qry = qry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & " and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' " & tmp & ") as pmqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
            ' The alternate and sub-unit columns below repeat the main-unit pattern with AltQty
            ' and SubQty: a negated line adjustment, an uncorrelated method 1 total, and a
            ' per-voucher sum.
            qry = qry & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as aqty1,"
            qry = qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlaqty1,"
            qry = qry & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & " and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' " & tmp & ") as paqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
            qry = qry & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as sqty1,"
            qry = qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlsqty1,"
            qry = qry & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & " and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' " & tmp & ") as psqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
        ElseIf ReportFilters(6) = "Main" Then
            ' The single-unit modes emit the same three sums under the qty1, tlqty1 and pqty1
            ' aliases, reading Mainqty, AltQty or SubQty according to the branch.
            qry = qry & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as qty1,"
            qry = qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlqty1,"
            qry = qry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & " and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' " & tmp & ") as pqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Alternate" Then
            qry = qry & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as qty1,"
            qry = qry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlqty1,"
            qry = qry & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & " and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' " & tmp & ") as pqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        ElseIf ReportFilters(6) = "Sub" Then
            qry = qry & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as qty1,"
            qry = qry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlqty1,"
            qry = qry & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & " and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' " & tmp & ") as pqty1,"
            qry = qry & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
        End If
        ' The adjustment amount is negated like the quantities. tlamt below totals method 1
        ' amounts under the same uncorrelated conditions as tlmqty1, which gives the numerator of
        ' the average price used on adjustment rows.
        qry = qry & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=2 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as amt,"
        qry = qry & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & title & ")  and ip.rectype = " & SqlNumber(ReportFilters(9)) & "  and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlNumber(ReportFilters(8)) & "  and ip.method=1 " & tmp & "  and ip.para1='" & SqlQuoteText(ReportFilters(12)) & "' and ip.para2='" & SqlQuoteText(ReportFilters(13)) & "' and ip.para3='" & SqlQuoteText(ReportFilters(14)) & "' and ip.para4='" & SqlQuoteText(ReportFilters(15)) & "' and ip.para5='" & SqlQuoteText(ReportFilters(16)) & "' ) as tlamt"
        ' method=2 and the date range select the adjustment rows. The party, item, MC, bin,
        ' parameter, refno and refcode filters that follow match those of the first part.
        If ReportFilters(5) = "Due" Then
            qry = qry & "  from vchitemref where method=2 and rectype = " & SqlNumber(ReportFilters(9)) & " and  duedate>=" & CDateToStringForSQl(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CDateToStringForSQl(CDate(ReportFilters(4)), 0, False) & ""
        Else
            qry = qry & "  from vchitemref where method=2 and rectype = " & SqlNumber(ReportFilters(9)) & " and dated>=" & CDateToStringForSQl(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CDateToStringForSQl(CDate(ReportFilters(4)), 0, False) & ""
        End If
        qry = qry & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
        qry = qry & " and partycode = " & tmpPartyCode & " and para1='" & SqlQuoteText(ReportFilters(12)) & "' and para2='" & SqlQuoteText(ReportFilters(13)) & "' and para3='" & SqlQuoteText(ReportFilters(14)) & "' and para4='" & SqlQuoteText(ReportFilters(15)) & "' and para5='" & SqlQuoteText(ReportFilters(16)) & "'"
        qry = qry & " and refno = '" & SqlQuoteText(ReportFilters(1)) & "' and refcode =" & SqlNumber(ReportFilters(8)) & "  and rectype = " & SqlNumber(ReportFilters(9)) & ""
        ' The ORDER BY applies to the whole union, so method 1 and method 2 rows interleave by
        ' date, then by voucher and line. The running pending balance in the loop depends on this
        ' order, and changing it changes the figures shown.
        qry = qry & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype order by dated,vchcode,itemsrno,srno,refcode"
        ' Every running balance and seed flag starts at zero once per call, not once per row, so
        ' the chain across adjustment rows spans the whole result.
        tm_gm = 0
        qtyFlag = 0
        tmg_m = 0
        tml = 0
        tla_amt = 0
        amt = 0
        tmalt = 0
        mainFlag = 0
        tmalt_c = 0
        tlmqty = 0
        contra = 0
        altFlag = 0
        ta_q_c = 0
        tla_q = 0
        sa_q = 0
        subFlag = 0
        sa_q_c = 0
        tlsa_q = 0
        Dim rs As New ADODB.Recordset
        ' The loop reads rs.RecordCount for progress and assigns values to rs fields, so both
        ' depend on the kind of recordset RunSqlQueryReturn returns.
        rs = QueryExecutor.RunSqlQueryReturn(qry, 1)
        ReportRowCounter = 1
        ' Loop start
        While Not rs.EOF
            ' reportAbort is checked before each row. Every run ends by setting it True, so the
            ' caller must clear it before calling, or no rows are added.
            If AppGlobals.reportAbort Then
                Exit While
            End If
            ' The counter starts at 1, so with 4 rows the bar shows 25, 50, 75 and then 100 on the
            ' last row, staying within the bar's default range.
            PrgressBar.Value = ((ReportRowCounter) / rs.RecordCount) * 100
            ReportRowCounter = ReportRowCounter + 1
            ' The slots are blanked for each row because rowData is shared. A row that leaves a
            ' price cell unset would otherwise show the previous row's value in it.
            rowData(0) = ""
            rowData(1) = ""
            rowData(2) = ""
            rowData(3) = ""
            rowData(4) = ""
            rowData(5) = ""
            rowData(6) = ""
            rowData(7) = ""
            rowData(8) = ""
            rowData(9) = ""
            rowData(10) = ""
            rowData(11) = ""
            rowData(12) = ""
            rowData(13) = ""
            rowData(14) = ""
            rowData(15) = ""
            rowData(16) = ""
            rowData(17) = ""
            rowData(18) = ""
            rowData(19) = ""
            rowData(20) = ""
            rowData(21) = ""
            rowData(22) = ""
            rowData(23) = ""
            rowData(24) = ""
            rowData(25) = ""
            rowData(26) = ""
            rowData(27) = ""
            rowData(28) = ""
            rowData(29) = ""
            rowData(30) = ""
            rowData(31) = ""
            rowData(32) = ""
            rowData(33) = ""
            rowData(34) = ""
            rowData(35) = ""
            rowData(36) = ""
            rowData(37) = ""
            ' i is the running column index for both rowData and Throw_Total_Footer. Each cell
            ' step advances it by one, which keeps every cell under its heading.
            i = 0
            ' Method 1 rows come from the first union part and show their own quantities. The only
            ' other method the query returns is 2, the adjustment rows.
            If rs.Fields("method").Value = 1 Then
                ' amt is the absolute value of the line amount, or 0 when the sum is null. For
                ' example, a summed amount of -1200 gives 1200.
                If IsDBNull(rs.Fields("amt").Value) Then
                    amt = 0
                Else
                    If rs.Fields("amt").Value < 0 Then
                        amt = rs.Fields("amt").Value * -1
                    Else
                        amt = rs.Fields("amt").Value
                    End If
                End If
                rowData(i) = rs.Fields("refno").Value
                i = i + 1

                rowData(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1

                ' A negative vchcode shows the refno in the voucher number column instead of
                ' vchno.
                If rs.Fields("vchcode").Value < 0 Then
                    rowData(i) = Trim(rs.Fields("refno").Value)
                    i = i + 1
                Else
                    rowData(i) = Trim(rs.Fields("vchno").Value)
                    i = i + 1
                End If

                ' Vchtype2ShortName turns the numeric vchtype into the text shown in the Type
                ' column.
                rowData(i) = MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                i = i + 1

                rowData(i) = rs.Fields("pname").Value
                i = i + 1
                If ReportFilters(6) = "All" Then
                    rowData(i) = rs.Fields("munit").Value
                    i = i + 1

                    ' Method 1 rows fill the quantity column and leave the adjusted and pending
                    ' columns blank. The quantity is also added to the footer total of the same
                    ' column.
                    rowData(i) = FormatDecimal(rs.Fields("mqty1").Value, 2)
                    ' A blank or all-space footer slot is set to 0 before adding, because an empty
                    ' string can't be converted to a number. For example, a blank slot followed by
                    ' rows of 12.5 and 7.5 ends at 20, formatted to two places.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("mqty1").Value), 2)
                    i = i + 1

                    rowData(i) = ""
                    i = i + 1

                    rowData(i) = ""
                    i = i + 1

                    If ReportFilters(7) = "Y" Then
                        ' The price is the absolute amount divided by the line's main quantity.
                        ' For example, amt 1200 over mqty1 40 shows 30.
                        rowData(i) = FormatDecimal(amt / rs.Fields("mqty1").Value, 2)
                        i = i + 1
                    End If
                    If InventorySettings.AltQtyDecimal = -1 Then
                        rowData(i) = rs.Fields("aunit").Value
                        i = i + 1

                        rowData(i) = FormatDecimal(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("aqty1").Value), 2)
                        i = i + 1

                        rowData(i) = ""
                        i = i + 1

                        rowData(i) = ""
                        i = i + 1

                        ' Each unit's price divides the same amount by that unit's quantity. A
                        ' line of 1200 with 40 main and 10 alternate shows 30 and 120.
                        If ReportFilters(7) = "Y" Then
                            rowData(i) = FormatDecimal(amt / rs.Fields("aqty1").Value, 2)
                            i = i + 1
                        End If
                    End If
                    If InventorySettings.SubUnitDecimal = -1 Then
                        rowData(i) = rs.Fields("sunit").Value
                        i = i + 1

                        rowData(i) = FormatDecimal(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("sqty1").Value), 2)
                        i = i + 1

                        rowData(i) = ""
                        i = i + 1

                        rowData(i) = ""
                        i = i + 1

                        If ReportFilters(7) = "Y" Then
                            rowData(i) = FormatDecimal(amt / rs.Fields("sqty1").Value, 2)
                            i = i + 1
                            ' In All mode the Amount cell and its footer total come only with the
                            ' sub-unit block, and they use the absolute amount.
                            rowData(i) = FormatDecimal(amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + amt, 2)
                            i = i + 1
                        End If
                    End If
                Else
                    rowData(i) = rs.Fields("unit").Value
                    i = i + 1

                    ' qty1 and unit hold Mainqty, AltQty or SubQty and the matching unit name,
                    ' depending on the query branch chosen by filter 6.
                    rowData(i) = FormatDecimal(rs.Fields("qty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("qty1").Value), 2)
                    i = i + 1

                    rowData(i) = ""
                    i = i + 1

                    rowData(i) = ""
                    i = i + 1

                    If ReportFilters(7) = "Y" Then
                        rowData(i) = FormatDecimal(amt / rs.Fields("qty1").Value, 2)
                        i = i + 1
                        rowData(i) = FormatDecimal(amt, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + amt, 2)
                        i = i + 1
                    End If
                End If

                ' The ListViewItem takes the whole rowData array, so each slot becomes a cell in
                ' column order.
                listItem = New ListViewItem(rowData)
                ' The Tag packs vchcode, series and vchtype separated by semicolons, with a
                ' trailing one, for whatever reads a selected row.
                listItem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(listItem)
            Else
                ' tla_amt is the absolute value of tlamt, the method 1 amount total over all lines
                ' of the item, or 0 when it is null. It is the numerator of every price and
                ' pending amount in an adjustment row.
                If IsDBNull(rs.Fields("tlamt").Value) Then
                    tla_amt = 0
                Else
                    If rs.Fields("tlamt").Value < 0 Then
                        tla_amt = rs.Fields("tlamt").Value * -1
                    Else
                        tla_amt = rs.Fields("tlamt").Value
                    End If
                End If
                ' The five leading cells are built as for method 1 rows, including the refno in
                ' place of vchno for a negative vchcode.
                rowData(i) = rs.Fields("refno").Value
                i = i + 1
                rowData(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                i = i + 1
                If rs.Fields("vchcode").Value < 0 Then
                    rowData(i) = Trim(rs.Fields("refno").Value)
                    i = i + 1
                Else
                    rowData(i) = Trim(rs.Fields("vchno").Value)
                    i = i + 1
                End If
                rowData(i) = MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                i = i + 1
                rowData(i) = rs.Fields("pname").Value
                i = i + 1
                If ReportFilters(6) = "All" Then
                    rowData(i) = rs.Fields("munit").Value
                    i = i + 1
                    ' On adjustment rows the quantity column stays blank and the adjusted quantity
                    ' goes in the next column.
                    rowData(i) = ""
                    i = i + 1
                    ' The adjusted quantity is shown and totalled as an absolute value, so the
                    ' footer sums magnitudes whatever sign each row carries.
                    If rs.Fields("mqty1").Value < 0 Then
                        rowData(i) = FormatDecimal(rs.Fields("mqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                        i = i + 1
                    Else
                        rowData(i) = FormatDecimal(rs.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("mqty1").Value), 2)
                        i = i + 1
                    End If
                    ' A null tlmqty1, which means no matching method 1 rows, is taken as 0.
                    If IsDBNull(rs.Fields("tlmqty1").Value) Then
                        tlmqty = 0
                    Else
                        tlmqty = rs.Fields("tlmqty1").Value
                    End If
                    ' The query returned mqty1 negated, so negating the field brings it back to
                    ' the sign stored in vchitemref, and the balance below adds it with that sign.
                    ' The change is made in rs itself, so later reads of this field on the same
                    ' row see the new value.
                    rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                    ' Only the first adjustment row seeds the balance from tlmqty1; later rows add
                    ' their own quantity to the carried tmalt. For example, tlmqty1 100 with
                    ' stored adjustments of -30 and then -20 gives a pending 70, then 50. Method 1
                    ' rows in between leave tmalt unchanged.
                    If mainFlag = 0 Then
                        tmalt = tlmqty + rs.Fields("mqty1").Value
                        mainFlag = 1
                    Else
                        tmalt_c = tmalt + rs.Fields("mqty1").Value
                        tmalt = tmalt_c
                    End If
                    ' The pending cell shows the absolute balance, while tmalt keeps its sign for
                    ' the next row and for the amount written after the unit blocks.
                    If tmalt < 0 Then
                        rowData(i) = FormatDecimal((tmalt * -1), 2)
                        i = i + 1
                    Else
                        rowData(i) = FormatDecimal(tmalt, 2)
                        i = i + 1
                    End If
                    ' The price is the method 1 amount total over the method 1 quantity total;
                    ' tlamt 5000 over tlmqty1 100 gives 50. When tlmqty1 is null the cell stays
                    ' blank, but i still advances so later cells keep their columns.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(rs.Fields("tlmqty1").Value) Then rowData(i) = FormatDecimal(tla_amt / rs.Fields("tlmqty1").Value, 2)
                        i = i + 1
                    End If
                    ' The alternate block repeats the main-unit steps with aqty1, tlaqty1 and the
                    ' contra balance, which altFlag lets be seeded once.
                    If InventorySettings.AltQtyDecimal = -1 Then
                        rowData(i) = rs.Fields("aunit").Value
                        i = i + 1
                        rowData(i) = ""
                        i = i + 1
                        If rs.Fields("aqty1").Value < 0 Then
                            rowData(i) = FormatDecimal(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            i = i + 1
                        Else
                            rowData(i) = FormatDecimal(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("aqty1").Value), 2)
                            i = i + 1
                        End If
                        If IsDBNull(rs.Fields("tlaqty1").Value) Then
                            tla_q = 0
                        Else
                            tla_q = rs.Fields("tlaqty1").Value
                        End If
                        ' As with mqty1, the alternate adjusted quantity is brought back to its
                        ' stored sign before it is added to contra.
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        If altFlag = 0 Then
                            contra = tla_q + rs.Fields("aqty1").Value
                            altFlag = 1
                        Else
                            ta_q_c = contra + rs.Fields("aqty1").Value
                            contra = ta_q_c
                        End If
                        ' As with the main balance, only the displayed contra is made positive. The
                        ' following adjustment is added to the signed figure.
                        If contra < 0 Then
                            rowData(i) = FormatDecimal(contra * -1, 2)
                            i = i + 1
                        Else
                            rowData(i) = FormatDecimal(contra, 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlaqty1").Value) Then rowData(i) = FormatDecimal(tla_amt / rs.Fields("tlaqty1").Value, 2)
                            i = i + 1
                        End If
                    End If
                    ' The sub-unit block repeats the pattern with sqty1, tlsqty1 and the sa_q
                    ' balance, which subFlag lets be seeded once.
                    If InventorySettings.SubUnitDecimal = -1 Then
                        rowData(i) = rs.Fields("sunit").Value
                        i = i + 1
                        rowData(i) = ""
                        i = i + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            rowData(i) = FormatDecimal(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("sqty1").Value * -1), 2)
                            i = i + 1
                        Else
                            rowData(i) = FormatDecimal(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("sqty1").Value), 2)
                            i = i + 1
                        End If
                        If IsDBNull(rs.Fields("tlsqty1").Value) Then
                            tlsa_q = 0
                        Else
                            tlsa_q = rs.Fields("tlsqty1").Value
                        End If
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        If subFlag = 0 Then
                            sa_q = tlsa_q + rs.Fields("sqty1").Value
                            subFlag = 1
                        Else
                            sa_q_c = sa_q + rs.Fields("sqty1").Value
                            sa_q = sa_q_c
                        End If
                        ' As with contra, only the displayed sa_q is made positive, so the next row
                        ' continues from the signed figure.
                        If sa_q < 0 Then
                            rowData(i) = FormatDecimal(sa_q * -1, 2)
                            i = i + 1
                        Else
                            rowData(i) = FormatDecimal(sa_q, 2)
                            i = i + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rs.Fields("tlsqty1").Value) Then rowData(i) = FormatDecimal(tla_amt / rs.Fields("tlsqty1").Value, 2)
                            i = i + 1
                        End If
                    End If
                    ' The pending amount is the average main price times the signed main balance:
                    ' tla_amt 5000, tlmqty1 100 and tmalt 70 give 3500. This cell and its footer
                    ' total are written after the unit blocks, whatever the price flag and
                    ' settings.
                    If Not IsDBNull(rs.Fields("tlmqty1").Value) Then rowData(i) = FormatDecimal(tla_amt / rs.Fields("tlmqty1").Value * tmalt, 2) ' amount on the pending main qty
                    ' The footer slot is seeded with 0 even when tlmqty1 is null, so it holds a
                    ' number even though nothing is added to it.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    If Not IsDBNull(rs.Fields("tlmqty1").Value) Then Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(tla_amt / rs.Fields("tlmqty1").Value * tmalt), 2)
                    i = i + 1
                Else
                    ' The single-unit branch follows the same steps with qty1, tlqty1 and the
                    ' tm_gm balance, which qtyFlag lets be seeded once.
                    rowData(i) = rs.Fields("unit").Value
                    i = i + 1
                    rowData(i) = ""
                    i = i + 1
                    If rs.Fields("qty1").Value < 0 Then
                        rowData(i) = FormatDecimal(rs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("qty1").Value * -1), 2)
                        i = i + 1
                    Else
                        rowData(i) = FormatDecimal(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(rs.Fields("qty1").Value), 2)
                        i = i + 1
                    End If

                    If IsDBNull(rs.Fields("tlqty1").Value) Then
                        tml = 0
                    Else
                        tml = rs.Fields("tlqty1").Value
                    End If
                    ' qty1 is brought back to its stored sign before tm_gm adds it, as in the All
                    ' branch.
                    rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                    ' For example, tlqty1 80 with stored adjustments of -50 and then -40 leaves
                    ' tm_gm at 30, then at -10. The cell shows 10, while the amount below uses
                    ' -10.
                    If qtyFlag = 0 Then
                        tm_gm = tml + rs.Fields("qty1").Value
                        qtyFlag = 1
                    Else
                        tmg_m = tm_gm + rs.Fields("qty1").Value
                        tm_gm = tmg_m
                    End If
                    ' Only the displayed tm_gm is made positive, so later rows continue from the
                    ' signed figure. The amount below also uses the signed value.
                    If tm_gm < 0 Then
                        rowData(i) = FormatDecimal(tm_gm * -1, 2)
                        i = i + 1
                    Else
                        rowData(i) = FormatDecimal(tm_gm, 2)
                        i = i + 1
                    End If
                    ' The price and the pending amount appear only when the price flag is Y,
                    ' matching the two extra columns added for the single-unit modes.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(rs.Fields("tlqty1").Value) Then rowData(i) = FormatDecimal(tla_amt / rs.Fields("tlqty1").Value, 2)
                        i = i + 1

                        If Not IsDBNull(rs.Fields("tlqty1").Value) Then rowData(i) = FormatDecimal(tla_amt / rs.Fields("tlqty1").Value * tm_gm, 2) ' amount on the pending qty
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        If Not IsDBNull(rs.Fields("tlqty1").Value) Then Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(tla_amt / rs.Fields("tlqty1").Value * tm_gm), 2)
                        i = i + 1
                    End If
                End If

                listItem = New ListViewItem(rowData)
                listItem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(listItem)
            End If
            ' MoveNext is the only step that advances the recordset. An abort leaves the loop
            ' before it and goes straight to closing.
            rs.MoveNext()
        End While
        ' The recordset is closed whether the loop ran out of rows or was aborted.
        rs.Close()
        ' The columns show only in Details view. Grid lines and full-row selection are set after
        ' the rows are added.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both globals end up True here, the same state the early exit leaves.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden, and DoEvents lets the form repaint before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal. Concatenating with an empty string turns
    ''' Nothing into an empty string, and each single quote is doubled so it stays inside the
    ''' literal; for example, a'b becomes a''b.
    ''' </summary>
    Private Function SqlQuoteText(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

End Class
