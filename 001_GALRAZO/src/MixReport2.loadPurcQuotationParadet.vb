' Fills a ListView with a pending purchase quotation report for one item, where each quotation
' line is followed by the adjustment lines drawn against it, with running pending quantities and a
' remaining value. The single method reads its filters by position from ReportFilters, builds the
' columns and header labels, then runs one grouped SQL query for quotation lines (method=1). For
' each of those lines it runs a second query for adjustment lines (method=2) that share its
' refcode. Column totals build up in Throw_Total_Footer as formatted strings, each at the same
' index as the column it totals. When RefreshReport is checked and ReportReload is already True,
' it skips the rebuild and only raises the abort flags; both paths end by applying list settings,
' setting AppGlobals.reportAbort and hiding the progress bar.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 MC name, 3 bin name, 4
    ''' voucher code, 5 and 6 the from and to dates, 7 the master1 column shown as party name, 8 the
    ''' unit ("All", "Main", "Alternate" or "Sub"), 9 "Y" to show amounts, 10 to 14 the five
    ''' parameter values, 15 the rectype.
    ''' </summary>
    Public Sub loadPurcQuotationParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim amt As Double
        Dim Qty As Double
        Dim paragrpcode As Long
        Dim paracnt As Integer
        Dim udtMasterIG As MasterConfig.udtMasterItemGrp
        ' A second call, made while RefreshReport is checked and after a first build has set
        ' ReportReload, takes this branch. It leaves the list as it is and only sets the shared
        ' abort flags.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here means the next call with RefreshReport checked goes to the
            ' abort branch above instead of rebuilding.
            ReportReload = True

            amt = 0
            LableHading.Text = "Pending Purchase Quotation Statements - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is handed on here before any row adds to it. The row code below
            ' treats any blank footer entry as zero before adding.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim INR As String = ""
            ' The item group record is loaded from the parameter group code of the item named in
            ' filter 1. Only its ParameterConfigType is used, to pick how parameter names are
            ' turned into codes.
            udtMasterIG = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0)))
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)
            ' Column order must match the order in which RecArr is filled below. With "All",
            ' indices 4 to 12 hold the quantity columns, so Amount is 13 and Remarks 14. With a
            ' single unit, indices 4 to 6 hold them, so Amount is 7 and Remarks 8.
            If ReportFilters.Item(8) = "All" Then
                MastList.Columns.Add("Main Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pen. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pen. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Quotation Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            End If
            ' Whether Amount is shown shifts Remarks by one, and the row code uses the same filter
            ' 9 test to stay aligned.
            If ReportFilters.Item(9) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            ' The header shows the unit and the names of all five parameter filters, even those
            ' left blank.
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(8) & ", Para1:" & _
                           MasterData.MasterParameterCode2Name(ReportFilters.Item(10)) & ", Para2:" & _
                           MasterData.MasterParameterCode2Name(ReportFilters.Item(11)) & ", Para3:" & _
                           MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) & ", Para4:" & _
                           MasterData.MasterParameterCode2Name(ReportFilters.Item(13)) & ", Para5:" & _
                             MasterData.MasterParameterCode2Name(ReportFilters.Item(14)) & ""
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(1)
            ' Dates shown in the header and in each row use the company's alternate date form when
            ' it is set, and dd-MM-yyyy otherwise.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header5.Text = "From : " & ToAltDate(ReportFilters.Item(5)) & " To : " & ToAltDate(ReportFilters.Item(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If
            If AppConfig.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2) & " , Bin Name : " & ReportFilters.Item(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(2)
            End If
            ' RecArr has 41 slots, but each row clears only indices 0 to 15. That covers the
            ' widest layout: All plus Amount plus Remarks uses indices 0 to 14.
            Dim RecArr(40) As String
            Dim partycode As Long = -1
            Dim M1code As Long = -1
            Dim mccode As Long = -1
            Dim filtersq As String = " and ip.dated>=" & SqlDate(CDate(ReportFilters.Item(5)), 0, False) & "  and ip.dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
            ' Each quotation row brings its party name from master1 through the column named in
            ' filter 7, and its series code from tran1 for the row Tag.
            Dim sqString As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' The unit filter decides the summed quantity aliases. All gives tmqty1, taqty1 and
            ' tsqty1, and any single unit gives tqty1. The row code later reads these same
            ' aliases.
            If ReportFilters.Item(8) = "All" Then
                sqString &= "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters.Item(8) = "Main" Then
                sqString &= "sum(Mainqty) as tqty1"
            ElseIf ReportFilters.Item(8) = "Alternate" Then
                sqString &= "sum(AltQty) as tqty1"
            ElseIf ReportFilters.Item(8) = "Sub" Then
                sqString &= "sum(SubQty) as tqty1"
            End If
            sqString &= ",sum(amount) as amt"
            ' Only quotation-side lines (method=1) of the selected voucher and rectype are read
            ' here. Adjustment lines are fetched per reference further down.
            sqString &= "  from vchitemref where rectype=" & ReportFilters.Item(15) & " and method=1 and vchcode=" & ReportFilters.Item(4) & " "
            sqString &= "  and dated>=" & SqlDate(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False)
            ' Item, party, MC and bin names from the filters are turned into codes by
            ' MasterName2Code, so all four must match exactly.
            sqString &= "   and itemcode=" & MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & _
                        " and mccode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(3), 130, 0)

            ' Each non-blank parameter filter adds one condition on its paraN column. With config
            ' type 0 the name is looked up with group -1; otherwise it is looked up within the
            ' item's parameter group.
            If udtMasterIG.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                    ' A lookup result of 0 means no code was found, so the column is compared to
                    ' the typed text. Otherwise it is compared to the fixed prefix followed by the
                    ' code, e.g. code 7 gives '@#@#@#7'.
                    If paracnt = 0 Then INR &= " and para1 = '" & ReportFilters.Item(10) & "'" Else INR &= " and para1 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(11) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                    If paracnt = 0 Then INR &= " and para2 = '" & ReportFilters.Item(11) & "'" Else INR &= " and para2 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(12) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                    If paracnt = 0 Then INR &= " and para3 = '" & ReportFilters.Item(12) & "'" Else INR &= " and para3 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(13) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                    If paracnt = 0 Then INR &= " and para4 = '" & ReportFilters.Item(13) & "'" Else INR &= " and para4 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(14) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                    If paracnt = 0 Then INR &= " and para5 = '" & ReportFilters.Item(14) & "'" Else INR &= " and para5 = '@#@#@#" & paracnt & "'"
                End If
            Else

                paragrpcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(1), 6, 0))
                If ReportFilters.Item(10) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, paragrpcode)
                    If paracnt = 0 Then INR &= " and para1 = '" & ReportFilters.Item(10) & "'" Else INR &= " and para1 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(11) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, paragrpcode)
                    If paracnt = 0 Then INR &= " and para2 = '" & ReportFilters.Item(11) & "'" Else INR &= " and para2 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(12) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, paragrpcode)
                    If paracnt = 0 Then INR &= " and para3 = '" & ReportFilters.Item(12) & "'" Else INR &= " and para3 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(13) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, paragrpcode)
                    If paracnt = 0 Then INR &= " and para4 = '" & ReportFilters.Item(13) & "'" Else INR &= " and para4 = '@#@#@#" & paracnt & "'"
                End If
                If ReportFilters.Item(14) <> "" Then
                    paracnt = MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, paragrpcode)
                    If paracnt = 0 Then INR &= " and para5 = '" & ReportFilters.Item(14) & "'" Else INR &= " and para5 = '@#@#@#" & paracnt & "'"
                End If

            End If


            sqString &= INR
            ' Grouping includes para1 to para5, so one reference with two parameter combinations
            ' gives two quotation rows. Ordering by date and voucher keeps rows in posting order.
            sqString &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,para1,para2,para3,para4,para5,partycode order by dated,vchcode,vchno,refcode"
            Dim Reco As New Recordset
            ' The same recordset is walked once, and a second query runs for every row in it.
            Reco = QueryExecutor.RunSqlQueryReturn(sqString, 1)
            Dim ReportRowNo As Integer
            ReportRowNo = 1

            Dim tq1 As Double
            Dim tq As Double
            Dim taq As Double

            Dim btau As Double
            Dim balamt As Double

            While Reco.EOF = False
                ' The loop stops adding quotation rows as soon as the shared abort flag is set.
                ' Rows already added stay in the list.
                If AppGlobals.reportAbort = True Then Exit While
                ' The bar shows the share of rows started. With 4 rows it shows 25, 50, 75 and
                ' then 100 on the last row.
                PrgressBar.Value = ReportRowNo / Reco.RecordCount * 100
                ReportRowNo = ReportRowNo + 1
                ' RecArr is reused for every row, so earlier values must be blanked before the new
                ' row is filled.
                RecArr(0) = ""
                RecArr(1) = ""
                RecArr(2) = ""
                RecArr(3) = ""
                RecArr(4) = ""
                RecArr(5) = ""
                RecArr(6) = ""
                RecArr(7) = ""
                RecArr(8) = ""
                RecArr(9) = ""
                RecArr(10) = ""
                RecArr(11) = ""
                RecArr(12) = ""
                RecArr(13) = ""
                RecArr(14) = ""
                RecArr(15) = ""

                Dim Z As Integer = 0
                ' Running balances are reset for each quotation row. This way the pending
                ' quantities shown on its adjustment rows count down from this quotation's own
                ' quantity only.
                Qty = 0 : tq1 = 0 : tq = 0 : taq = 0 : btau = 0
                If AppGlobals.Comp_CompanyDateType = AltDateType Then
                    RecArr(Z) = ToAltDate(Reco.Fields("dated").Value)
                Else
                    RecArr(Z) = Format(Reco.Fields("dated").Value, "dd-MM-yyyy")
                End If


                Z = Z + 1 : RecArr(Z) = Trim(Reco.Fields("refno").Value)
                Z = Z + 1 : RecArr(Z) = Reco.Fields("pname").Value
                Z = Z + 1 : RecArr(Z) = Trim(Reco.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(Reco.Fields("vchtype").Value)

                Z = Z + 1
                ' With "All", each unit takes three columns: quotation quantity, adjustment and
                ' pending. On the quotation row only the first of each three is filled, at indices
                ' 4, 7 and 10.
                If ReportFilters.Item(8) = "All" Then

                    RecArr(Z) = NumFmt(Reco.Fields("tmqty1").Value, 2)
                    ' A blank footer cell starts at 0. The sum is stored back through NumFmt, so
                    ' each cell holds a two-decimal string that CDbl parses again on the next add.
                    If Len(Trim(Throw_Total_Footer(Z))) = 0 Then Throw_Total_Footer(Z) = 0
                    Throw_Total_Footer(Z) = NumFmt(CDbl(Throw_Total_Footer(Z)) + CDbl(Reco.Fields("tmqty1").Value), 2)

                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    RecArr(Z) = NumFmt(Reco.Fields("taqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Z))) = 0 Then Throw_Total_Footer(Z) = 0
                    Throw_Total_Footer(Z) = NumFmt(CDbl(Throw_Total_Footer(Z)) + CDbl(Reco.Fields("taqty1").Value), 2)

                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    RecArr(Z) = NumFmt(Reco.Fields("tsqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Z))) = 0 Then Throw_Total_Footer(Z) = 0
                    Throw_Total_Footer(Z) = NumFmt(CDbl(Throw_Total_Footer(Z)) + CDbl(Reco.Fields("tsqty1").Value), 2)

                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1

                    amt = Reco.Fields("amt").Value
                    tq1 = Reco.Fields("tmqty1").Value
                    tq = Reco.Fields("taqty1").Value
                    taq = Reco.Fields("tsqty1").Value

                    ' btau is the value per main unit. For example, amount 5000 over main quantity
                    ' 100 gives 50, and a zero quantity gives 0 to avoid dividing by zero.
                    If tq1 <> 0 Then btau = amt / tq1 Else btau = 0

                Else
                    ' With a single unit, the quotation quantity sits at index 4, with adjustment
                    ' and pending left blank at 5 and 6.
                    RecArr(Z) = NumFmt(Reco.Fields("tqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Z))) = 0 Then Throw_Total_Footer(Z) = 0
                    Throw_Total_Footer(Z) = NumFmt(CDbl(Throw_Total_Footer(Z)) + CDbl(Reco.Fields("tqty1").Value), 2)

                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    RecArr(Z) = ""
                    Z = Z + 1
                    amt = Reco.Fields("amt").Value
                    Qty = Reco.Fields("tqty1").Value
                    ' The rate here uses the selected unit's quantity, so the remaining value
                    ' follows that unit.
                    If Qty <> 0 Then btau = amt / Qty Else btau = 0
                End If

                If ReportFilters.Item(9) = "Y" Then
                    ' Amounts are shown and totalled as absolute values. For example, an amount of
                    ' -1200 shows as 1200 and adds 1200 to the footer.
                    If amt < 0 Then
                        RecArr(Z) = NumFmt((amt * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Z))) = 0 Then Throw_Total_Footer(Z) = 0
                        Throw_Total_Footer(Z) = NumFmt(CDbl(Throw_Total_Footer(Z)) + ((amt * -1)), 2)
                        Z = Z + 1
                    Else
                        RecArr(Z) = NumFmt(amt, 2)
                        If Len(Trim(Throw_Total_Footer(Z))) = 0 Then Throw_Total_Footer(Z) = 0
                        Throw_Total_Footer(Z) = NumFmt(CDbl(Throw_Total_Footer(Z)) + (amt), 2)
                        Z = Z + 1
                    End If
                End If
                ' The Remarks column is always left blank.
                RecArr(Z) = ""
                Z = Z + 1

                Dim Item As New ListViewItem(RecArr)
                ' The Tag holds vchcode, series and vchtype separated by semicolons, with a
                ' trailing semicolon.
                Item.Tag = Reco.Fields("vchcode").Value & ";" & Reco.Fields("series").Value & ";" & Reco.Fields("vchtype").Value & ";"
                MastList.Items.Add(Item)
                ' Adjustment lines (method=2) are matched to the quotation by refcode only, within
                ' the same rectype and date range. Their quantity sums are negated before use.
                Dim sqString1 As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters.Item(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters.Item(8) = "All" Then
                    sqString1 &= "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters.Item(8) = "Main" Then
                    sqString1 &= "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters.Item(8) = "Alternate" Then
                    sqString1 &= "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters.Item(8) = "Sub" Then
                    sqString1 &= "sum(SubQty)*-1 as tqty1"
                End If
                sqString1 &= "  from vchitemref where rectype=" & ReportFilters.Item(15) & " and method=2 and refcode=" & Reco.Fields("refcode").Value & " "
                sqString1 &= "  and dated>=" & SqlDate(CDate(ReportFilters.Item(5)), 0, False) & "  and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False)
                ' This query has no amount column, so the remaining value on adjustment rows comes
                ' from btau.
                sqString1 &= " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
                Dim Reco1 As New Recordset
                Reco1 = QueryExecutor.RunSqlQueryReturn(sqString1, 1)
                ' Each adjustment row is placed directly under its quotation row, in date and
                ' voucher order.
                While Reco1.EOF = False
                    RecArr(0) = ""
                    RecArr(1) = ""
                    RecArr(2) = ""
                    RecArr(3) = ""
                    RecArr(4) = ""
                    RecArr(5) = ""
                    RecArr(6) = ""
                    RecArr(7) = ""
                    RecArr(8) = ""
                    RecArr(9) = ""
                    RecArr(10) = ""
                    RecArr(11) = ""
                    RecArr(12) = ""
                    RecArr(13) = ""
                    RecArr(14) = ""
                    RecArr(15) = ""

                    Dim P As Integer = 0

                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        RecArr(P) = ToAltDate(Reco1.Fields("dated").Value)
                    Else
                        RecArr(P) = Format(Reco1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    P = P + 1 : RecArr(P) = Trim(Reco1.Fields("refno").Value)
                    P = P + 1 : RecArr(P) = Reco1.Fields("pname").Value
                    P = P + 1 : RecArr(P) = Trim(Reco1.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(Reco1.Fields("vchtype").Value)
                    P = P + 1
                    ' With "All", each unit's adjustment goes to the middle column of its three
                    ' and the running pending goes to the third. The quotation quantity columns
                    ' stay blank.
                    If ReportFilters.Item(8) = "All" Then

                        RecArr(P) = ""
                        P = P + 1
                        RecArr(P) = NumFmt(Reco1.Fields("tmqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(P))) = 0 Then Throw_Total_Footer(P) = 0
                        ' Adjustment totals build up in the adjustment column's footer cell, kept
                        ' apart from the quotation quantity totals.
                        Throw_Total_Footer(P) = NumFmt(CDbl(Throw_Total_Footer(P)) + CDbl(Reco1.Fields("tmqty1").Value), 2)

                        P = P + 1
                        ' Pending falls with each adjustment. For example, main quantity 100 minus
                        ' 30 shows 70, and a further 20 shows 50.
                        tq1 = tq1 - Reco1.Fields("tmqty1").Value
                        RecArr(P) = NumFmt((tq1), 2)

                        P = P + 1
                        RecArr(P) = ""
                        P = P + 1
                        RecArr(P) = NumFmt(Reco1.Fields("taqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(P))) = 0 Then Throw_Total_Footer(P) = 0
                        Throw_Total_Footer(P) = NumFmt(CDbl(Throw_Total_Footer(P)) + CDbl(Reco1.Fields("taqty1").Value), 2)

                        P = P + 1
                        tq = tq - Reco1.Fields("taqty1").Value
                        RecArr(P) = NumFmt((tq), 2)

                        P = P + 1
                        RecArr(P) = ""
                        P = P + 1
                        RecArr(P) = NumFmt(Reco1.Fields("tsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(P))) = 0 Then Throw_Total_Footer(P) = 0
                        Throw_Total_Footer(P) = NumFmt(CDbl(Throw_Total_Footer(P)) + CDbl(Reco1.Fields("tsqty1").Value), 2)

                        P = P + 1
                        taq = taq - Reco1.Fields("tsqty1").Value
                        RecArr(P) = NumFmt((taq), 2)
                        P = P + 1

                        ' In All mode, the remaining value is worked out from the main quantity
                        ' alone. For example, rate 50 times pending 70 gives 3500.
                        balamt = (btau * tq1)

                    Else
                        RecArr(P) = ""
                        P = P + 1
                        RecArr(P) = NumFmt(Reco1.Fields("tqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(P))) = 0 Then Throw_Total_Footer(P) = 0
                        Throw_Total_Footer(P) = NumFmt(CDbl(Throw_Total_Footer(P)) + CDbl(Reco1.Fields("tqty1").Value), 2)

                        P = P + 1
                        ' Qty carries the running pending for the selected unit across this
                        ' quotation's adjustment rows. For example, 40 minus 15 shows 25.
                        Qty = Qty - Reco1.Fields("tqty1").Value
                        RecArr(P) = NumFmt((Qty), 2)
                        P = P + 1
                        ' The remaining value is the rate times the pending quantity, e.g. 50
                        ' times 25 gives 1250.
                        balamt = (btau * Qty)
                    End If

                    ' On adjustment rows, the Amount column shows the absolute remaining value. It
                    ' adds into the same footer cell as the quotation amounts.
                    If ReportFilters.Item(9) = "Y" Then
                        If balamt < 0 Then
                            RecArr(P) = NumFmt((balamt * -1), 2)
                            If Len(Trim(Throw_Total_Footer(P))) = 0 Then Throw_Total_Footer(P) = 0
                            Throw_Total_Footer(P) = NumFmt(CDbl(Throw_Total_Footer(P)) + ((balamt * -1)), 2)
                            P = P + 1
                        Else
                            RecArr(P) = NumFmt((balamt), 2)
                            If Len(Trim(Throw_Total_Footer(P))) = 0 Then Throw_Total_Footer(P) = 0
                            Throw_Total_Footer(P) = NumFmt(CDbl(Throw_Total_Footer(P)) + (balamt), 2)
                            P = P + 1
                        End If
                    End If

                    RecArr(P) = ""
                    P = P + 1

                    Dim Item1 As New ListViewItem(RecArr)
                    ' The Tag carries the adjustment voucher's own codes, not those of the
                    ' quotation above it.
                    Item1.Tag = Reco1.Fields("vchcode").Value & ";" & Reco1.Fields("series").Value & ";" & Reco1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item1)
                    Reco1.MoveNext()
                End While
                ' Each adjustment recordset is closed before moving to the next quotation row.
                Reco1.Close()

                Reco.MoveNext()


            End While
            Reco.Close()
        End If
        ' These display settings run in both the build and the abort path. ApplyListSettings is
        ' keyed by this report's name.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ApplyListSettings("PurcQuotationParadet", MastList)

        ' Both paths end by setting the abort flag and hiding the progress bar. DoEvents lets the
        ' form repaint right away.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
