' Fills a ListView with a purchase register built from voucher lines, with its layout and filters
' driven by a positional filter list. loadPurchaseRegister69 first adds the columns that the
' filters and the company's country and tax type call for. It then builds one SQL query with
' correlated subqueries, runs it and walks the rows, which are grouped by voucher. The last
' voucher and series codes seen, together with per-voucher running sums, decide whether a row
' shows the voucher's own cells or blanks. They also make each voucher's amounts reach the string
' totals in Throw_Total_Footer once, whose index matches the column index. Optional-field rows in
' green are added when a voucher ends and once more after the loop, and shared ReportState flags
' handle re-entry and abort.
Partial Public Class AccRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account scope, 1 the group list, 2 the account
    ''' or category name, 3 and 4 the purchase-type scope and name, and 5 the series name. Slots 6
    ''' and 7 are the date range, 8 is the master1 column used for the account name, and 9 to 16, 18
    ''' and 19 are "Y"/"N" switches for columns, row kinds and record filters.
    ''' </summary>
    Public Sub loadPurchaseRegister69(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Integer
        Dim var() As String
        ' updpos is the index of the next cell in var. Every branch that fills cells must advance
        ' it in exactly the order the columns were added, or values land under the wrong headings.
        Dim updpos As Double
        Dim lvitem As ListViewItem
        Dim billsetflg As Boolean
        Dim RecACM As ADODB.Recordset
        Dim RecPur As ADODB.Recordset
        Dim salamt As Double
        Dim salacc As String
        Dim taxamt As Double
        Dim taxacc As String
        Dim AmtLimit As Double
        Dim OtherAmt As Double
        ' twdamt holds the voucher's taxable amount plus every tax total from gstsummary. The
        ' Other Amt cell is the grand total with twdamt taken off (type 2) or added (other types).
        Dim twdamt As Double
        Dim otheramtcess As Double
        Dim Foot As Integer
        Dim catstring As String
        Dim recvchotherinfo As ADODB.Recordset
        Dim cnt As Integer
        Dim noofop As Integer
        Dim opfield As String
        Dim prevseriescode As Long
        ' prevvchcode and prevseriescode hold the previous row's voucher and series. Comparing
        ' them with the current row separates a voucher's first row from its continuation rows.
        Dim prevvchcode As Long
        Dim WSQLCommond As String
        Dim WSearchCriteria As String
        ' A later call, made while the refresh box is ticked and a load has already set
        ' ReportReload, only raises the state flags, hides the progress bar and returns without
        ' touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Return
        End If
        ' Setting ReportReload here makes the next call with the refresh box ticked take the early
        ' return above.
        ReportReload = True
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        LableHading.Text = "Purchase Register"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call clearlabelsformultiple(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        AmtLimit = "99999999999.99"

        i = 0

        'Get Column Names in Heading
        '============================

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        ' Date, Vch No and Party Name are always the first three columns. Each condition that adds
        ' a column below has a matching cell step in the row loop, keyed on the same filter and
        ' company values.
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 230, HorizontalAlignment.Left)
        ' Only the heading changes here. The query below uses the same GST-type test to read
        ' master1.t10 or master1.t7 into GstNo.
        If ReportState.Comp_GSTType <> "VAT" Then
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
        Else
            If ReportFilters(9) = "Y" Then MastList.Columns.Add("TRN/TIN No.", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(10) = "Y" Then MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Purchase Type", 150, HorizontalAlignment.Left)
        ' For Pakistan with the tax breakup on (slot 11 "Y"), Bill Amount is not added here but
        ' after the tax columns, so the row loop skips its cell here in the same case.
        If ReportState.Comp_Country = "Pakistan" Then
            If ReportFilters(11) = "N" Then MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        End If
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Rate", 100, HorizontalAlignment.Right)
        End If

        ' Three layouts are possible: Pakistan gets four columns, any other non-India country gets
        ' three, and India gets taxable, IGST, CGST, SGST or UTGST, optional cess columns and
        ' Other Amt. For example, India with only cess enabled adds six columns.
        If ReportFilters(11) = "Y" Then
            If ReportState.Comp_Country = "Pakistan" Then
                MastList.Columns.Add("Taxable Amt", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Tax Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
            ElseIf ReportState.Comp_Country <> "India" Then
                MastList.Columns.Add("Taxable Amount", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("VAT Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Import Tax", 120, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Taxable Amount", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("IGST Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("CGST Amt", 120, HorizontalAlignment.Right)
                ' Only the label differs. The cell under it is always filled from TotalSgstAmt.
                If ReportState.Comp_UTState = True Then MastList.Columns.Add("UTGST Amt", 120, HorizontalAlignment.Right) Else MastList.Columns.Add("SGST Amt", 120, HorizontalAlignment.Right)
                ' A cess column appears when either the company flag or the GST setting is on. The
                ' fill code uses the same two-flag tests, which keeps the cells aligned.
                If ReportState.Comp_EnableCess = True Or GstInfoSettings.EnableCess = True Then MastList.Columns.Add("Cess Amt", 120, HorizontalAlignment.Right)
                If ReportState.Comp_EnableACess = True Or GstInfoSettings.EnableAddCess = True Then MastList.Columns.Add("Acess Amt", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Other Amt", 120, HorizontalAlignment.Right)
            End If
        End If

        ' These four columns are filled from the per-voucher account lookups made on each
        ' voucher's first row.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Purchase Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Purchase Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Tax Acc.", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Tax Amt.", 120, HorizontalAlignment.Right)
        End If


        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Call MoveListviewLocations("PurchaseRegister", MastList)

        ' var has 31 slots (0 to 30). The widest layout uses 22 of them, and surplus entries have
        ' no column to show in.
        ReDim var(30)
        catstring = "1"
        ' Slot 19 "Y" widens the trantype list to 1 and 1001. It also drops the approval filter
        ' below and colours the rows that filter would have removed.
        If ReportFilters(19) = "Y" Then catstring = "1,1001"

        Call clearlabelsformultiple(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' These five scope values are the same ones that add the V80 account filter to the query.
        ' Any other value leaves the label blank and adds no account filter.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account Name   : All"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account Name   : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
        End If
        If ReportFilters(3) = "ONE" Then
            Lbl_Header3.Text = "Purchase Type : " & ReportFilters(4)
        Else
            Lbl_Header3.Text = "Purchase Type : All"
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters(5)
        ' The same date-type test picks the display format for the Date cell in each row.
        If ReportState.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & appDspl(CDate(ReportFilters(6))) & " To : " & appDspl(CDate(ReportFilters(7)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")

        End If

        ' Each result row is one tran2 line. Voucher-level values such as the two approval fields
        ' and the grand total come from tran1 through subqueries keyed on vchcode, so they repeat
        ' on every line of the voucher.
        WSQLCommond = " select dated,vchno,vchcode,srno,vchtype,(select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval,(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as vchaproval1"
        ' The two branches differ only in the substring function, mid() versus SUBSTRING(). Both
        ' take 12 characters from position 11 of the earliest method-1 checklist entry.
        If ActiveModel = "Acc_Model" Then
            WSQLCommond = WSQLCommond & ",(select top 1 mid(entrydate, 11, 12) from checklist where vchcode=tran2.vchcode and method=1  order by entrydate asc)  as AddDate "
        Else
            WSQLCommond = WSQLCommond & ",(select top 1 SUBSTRING(entrydate, 11, 12) from checklist where vchcode=tran2.vchcode and method=1  order by entrydate asc)  as AddDate "
        End If
        ' GrandTotal repeats on every line of a voucher. That is why the footer additions below
        ' happen only when the voucher code changes.
        WSQLCommond = WSQLCommond & ",(select amount from tran1 where vchcode=tran2.vchcode) as GrandTotal"
        WSQLCommond = WSQLCommond & ",seriescode,(select top 1 m1.name from master1 as m1 where m1.code=tran2.seriescode) as seriescode1"

        ' ReportFilters(8) is placed into the SQL as a master1 column name, so it decides which
        ' master1 field fills the party name.
        WSQLCommond = WSQLCommond & ",V80,(select top 1 m1." & ReportFilters(8) & " from master1 as m1 where m1.code = tran2.V80) as AccountName "

        If ReportFilters(12) = "Y" Then
            WSQLCommond = WSQLCommond & ",mastercode1,(select name from master1 where code=tran2.mastercode1) as ItemName"
            ' qty is v145 negated here and negated again when displayed, so the cell shows v145 as
            ' stored; for example, 5 becomes -5 and then 5 again. The Rate column shows netamount,
            ' not price.
            WSQLCommond = WSQLCommond & ",v145 * -1  as qty ,v2 as price,v43 as netamount,v45 as netamount1"
        End If
        WSQLCommond = WSQLCommond & ",mastercode2,(select Name from master1 where code =tran2.mastercode2) as MaterialCentre"
        WSQLCommond = WSQLCommond & ",V81,(select top 1 m1.name from master1 as m1 where m1.code = tran2.V81) as SalePurType "

        If ReportState.Comp_GSTType <> "VAT" Then
            If ReportFilters(9) = "Y" Then WSQLCommond = WSQLCommond & ",(select top 1 m1.t10  from master1 as m1 where m1.code = tran2.V80) as GstNo"
        Else
            If ReportFilters(9) = "Y" Then WSQLCommond = WSQLCommond & ",(select top 1 m1.t7  from master1 as m1 where m1.code = tran2.V80) as GstNo"
        End If
        If ReportFilters(10) = "Y" Then WSQLCommond = WSQLCommond & ",(select top 1 m1.t18  from master1 as m1 where m1.code = tran2.V80) as MobileNo"

        ' Each sum is NULL when the voucher has no gstsummary rows, which is why every use below
        ' checks IsDBNull first.
        If ReportFilters(11) = "Y" Then
            WSQLCommond = WSQLCommond & ",(select sum(m1.taxamt)  from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalTaxableAmt"
            WSQLCommond = WSQLCommond & ",(select sum(m1.igstamt)  from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalIgstAmt"
            WSQLCommond = WSQLCommond & ",(select sum(m1.cgstamt)  from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalCgstAmt"
            WSQLCommond = WSQLCommond & ",(select sum(m1.sgstamt)  from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalSgstAmt"
            WSQLCommond = WSQLCommond & ",(select sum(m1.surchargeamt)  from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalCessAmt"
            WSQLCommond = WSQLCommond & ",(select sum(m1.acessamt)  from gstsummary as m1 where m1.vchcode=tran2.vchcode) as TotalAcessAmt"
        End If
        ' With slot 15 "Y", the party name, GST number and mobile cells come from the voucher's
        ' BillSettlement row instead of the account master.
        If ReportFilters(15) = "Y" Then
            WSQLCommond = WSQLCommond & ",(select partyname from BillSettlement where vchcode=tran2.vchcode) as PartyBillShip "
            WSQLCommond = WSQLCommond & ",(select add1 from BillSettlement where vchcode=tran2.vchcode) as add1BillShip "
            WSQLCommond = WSQLCommond & ",(select add2 from BillSettlement where vchcode=tran2.vchcode) as add2BillShip "
            WSQLCommond = WSQLCommond & ",(select add3 from BillSettlement where vchcode=tran2.vchcode) as add3BillShip "
            WSQLCommond = WSQLCommond & ",(select add4 from BillSettlement where vchcode=tran2.vchcode) as add4BillShip "
            WSQLCommond = WSQLCommond & ",(select name from master1 where code in(select statename from BillSettlement where vchcode=tran2.vchcode)) as statenameBillShip "
            WSQLCommond = WSQLCommond & ",(select statecode from BillSettlement where vchcode=tran2.vchcode) as statecodeBillShip "
            WSQLCommond = WSQLCommond & ",(select mobileno from BillSettlement where vchcode=tran2.vchcode) as mobilenoBillShip "
            WSQLCommond = WSQLCommond & ",(select emailid from BillSettlement where vchcode=tran2.vchcode) as emailidBillShip "
            WSQLCommond = WSQLCommond & ",(select itpan from BillSettlement where vchcode=tran2.vchcode) as itpanBillShip "
            WSQLCommond = WSQLCommond & ",(select gsttin from BillSettlement where vchcode=tran2.vchcode) as gsttinBillShip "
            WSQLCommond = WSQLCommond & ",(select aadharno from BillSettlement where vchcode=tran2.vchcode) as aadharnoBillShip "
        End If
        ' OtherAmt5 totals v3 over the voucher's trantype 2 lines.
        WSQLCommond = WSQLCommond & ",(select sum(t2.v3) from tran2 as t2 where t2.vchcode=tran2.vchcode  and trantype=2) as OtherAmt5"
        WSQLCommond = WSQLCommond & " from tran2 where  trantype in (" & catstring & ")   "
        ' Without slot 19, only vouchers whose tran1 row has Approvalstatus 0 or a non-zero v40
        ' are kept.
        If ReportFilters(19) = "N" Then WSQLCommond = WSQLCommond & " and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0)) "
        ' Slot 18 picks voucher type 2 alone or types 2 and 10. When both types are included, a
        ' named series is matched by its code under each type, since the name is looked up once
        ' per type.
        If ReportFilters(18) = "N" Then
            WSQLCommond = WSQLCommond & "  and vchtype=2  "
            If ReportFilters(5) = "--All Series--" Then
                WSQLCommond = WSQLCommond & ""
            Else
                WSQLCommond = WSQLCommond & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "  "
            End If
        Else
            WSQLCommond = WSQLCommond & "  and vchtype in (2,10)  "
            If ReportFilters(5) = "--All Series--" Then
                WSQLCommond = WSQLCommond & ""
            Else
                WSQLCommond = WSQLCommond & " and seriescode in ( " & MasterData.MasterSeriesName2Code(ReportFilters(5), 2) & "," & MasterData.MasterSeriesName2Code(ReportFilters(5), 10) & "  )  "
            End If
        End If


        ' Both date bounds are inclusive. The dates go through FormatDate before being placed in
        ' the SQL text.
        WSQLCommond = WSQLCommond & "  and dated >= " & FormatDate(CDate(ReportFilters(6)), 0, False) & " and dated <= " & FormatDate(CDate(ReportFilters(7)), 0, False) & ""
        'Get Account Code For Recordset Filtering on Account Name
        If ReportFilters(0) = "ONE" Then
            WSQLCommond = WSQLCommond & " and V80 in (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
        ElseIf ReportFilters(0) = "ALL" Then
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The text from ReplaceSpace is followed directly by -1. For the IN list to hold, it
            ' must be empty or end in a comma: "12,15," gives "in (12,15,-1)".
            WSQLCommond = WSQLCommond & " and V80 in ( select code from master1 where parentgrp in (" & ReplaceSpace(ReportFilters(1), False) & "-1))"
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is placed into the SQL unchanged and has to be a comma-separated
            ' list of account codes.
            WSQLCommond = WSQLCommond & " and V80 in (" & ReportState.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            WSQLCommond = WSQLCommond & " and V80 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If
        'Get Purchase Type For Recordset Filtering
        If ReportFilters(3) = "ONE" Then
            ' The purchase type is matched against tran1.v3 through the code looked up under
            ' master type 14.
            WSQLCommond = WSQLCommond & " and vchcode in (select vchcode from tran1 where  v3 in (" & MasterData.MasterName2Code(ReportFilters(4), 14, 0) & ")) "
        End If
        ' Without item detail, only each voucher's srno 1 line is fetched, so each voucher gives
        ' one list row.
        If ReportFilters(12) = "N" Then
            WSQLCommond = WSQLCommond & " and srno =1 "
        End If

        ' The rows of one voucher share its date and number, so this ordering keeps them together.
        ' The voucher-change tests in the loop rely on that.
        WSQLCommond = WSQLCommond & " order by dated,vchno,vchcode,srno,vchtype "

        'Fill the Master List view
        '=========================

        RecACM = New ADODB.Recordset
        RecACM = QueryExecutor.RunSqlQueryReturn(WSQLCommond, 1)

        ' ProgressCounter starts at 1 so the first row already shows progress. With 4 rows, the
        ' bar reads 25, 50, 75 and 100.
        ProgressCounter = 1


        WSearchCriteria = ""
        RecPur = New ADODB.Recordset


        salacc = ""
        salamt = 0
        taxacc = ""
        taxamt = 0
        OtherAmt = 0
        twdamt = 0
        ' The sentinel makes the first row count as a new voucher. It also stops the
        ' optional-field row from being written before any voucher has been seen.
        prevvchcode = -99999999999999
        prevseriescode = -99999999999999
        billsetflg = False
        ' The loop exits at once whenever ReportState.reportAbort is True. This method sets that
        ' flag itself when it finishes and never clears it, so rows appear only if it is False on
        ' entry.
        If RecACM.RecordCount > 0 Then
            Do Until RecACM.EOF
                If ReportState.reportAbort Then
                    Exit Sub
                End If
                PrgressBar.Value = (ProgressCounter / RecACM.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                ' Each row fills only some cells, so every slot is blanked first to keep values
                ' from the previous row out of the new one.
                For i = 0 To 30
                    var(i) = ""
                Next

                billsetflg = False
                ' With slot 16 "Y", every line repeats the voucher's own cells. Otherwise only the
                ' first line of each voucher does. Either way, footers are added only on the first
                ' line, because those additions test prevvchcode separately.
                If ReportFilters(16) = "Y" Then
                    billsetflg = True
                Else
                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then billsetflg = True
                    If prevvchcode = RecACM.Fields("Vchcode").Value Then billsetflg = False

                End If


                ' Per-voucher sums reset on each voucher's first row. They are filled only when
                ' that row has Srno 1; otherwise they stay 0 for the voucher.
                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                    salamt = 0
                    salacc = ""
                    taxamt = 0
                    taxacc = ""
                    OtherAmt = 0

                    twdamt = 0

                    ' For example, taxable 1000 and IGST 180 give twdamt 1180. A type 2 voucher
                    ' with GrandTotal 1250 then shows Other Amt 70, and a voucher of another type
                    ' with GrandTotal -1250 gives -70.
                    If ReportFilters(11) = "Y" And RecACM.Fields("Srno").Value = 1 Then
                        If Not IsDBNull(RecACM.Fields("TotalTaxableAmt").Value) Then twdamt = twdamt + CDbl(RecACM.Fields("TotalTaxableAmt").Value)
                        If Not IsDBNull(RecACM.Fields("TotalIgstAmt").Value) Then twdamt = twdamt + CDbl(RecACM.Fields("TotalIgstAmt").Value)
                        If Not IsDBNull(RecACM.Fields("TotalCgstAmt").Value) Then twdamt = twdamt + CDbl(RecACM.Fields("TotalCgstAmt").Value)
                        If Not IsDBNull(RecACM.Fields("TotalSgstAmt").Value) Then twdamt = twdamt + CDbl(RecACM.Fields("TotalSgstAmt").Value)
                        If Not IsDBNull(RecACM.Fields("TotalCessAmt").Value) Then twdamt = twdamt + CDbl(RecACM.Fields("TotalCessAmt").Value)
                        If Not IsDBNull(RecACM.Fields("TotalAcessAmt").Value) Then twdamt = twdamt + CDbl(RecACM.Fields("TotalAcessAmt").Value)
                    End If
                    ' Two grouped queries over the voucher's trantype 0 lines collect the lines
                    ' posted to accounts whose parentgrp is 122 and 118. Amounts are summed across
                    ' all matching accounts, but the name kept is the last one read, so accounts A
                    ' at 500 and B at 300 show 800 beside one name.
                    If ReportFilters(13) = "Y" And RecACM.Fields("Srno").Value = 1 Then

                        If Not IsDBNull(RecACM.Fields("OtherAmt5").Value) Then OtherAmt = FormatAmount2(RecACM.Fields("OtherAmt5").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        WSearchCriteria = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as salesaccount,sum(v3)  as salesamt from tran2 where vchcode=" & RecACM.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =122)  group by mastercode1"
                        RecPur = QueryExecutor.RunSqlQueryReturn(WSearchCriteria, 1)
                        If RecPur.RecordCount > 0 Then
                            Do Until RecPur.EOF
                                If Not IsDBNull(RecPur.Fields("salesaccount").Value) Then salacc = RecPur.Fields("salesaccount").Value
                                If Not IsDBNull(RecPur.Fields("salesamt").Value) Then salamt = salamt + RecPur.Fields("salesamt").Value
                                RecPur.MoveNext()
                            Loop
                        End If
                        WSearchCriteria = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as taxaccount,sum(v3) as taxamount from tran2 where vchcode=" & RecACM.Fields("vchcode").Value & "  and trantype=0 and mastercode1 in (select code from master1 where parentgrp =118) group by mastercode1"
                        RecPur = QueryExecutor.RunSqlQueryReturn(WSearchCriteria, 1)
                        If RecPur.RecordCount > 0 Then
                            Do Until RecPur.EOF
                                If Not IsDBNull(RecPur.Fields("taxaccount").Value) Then taxacc = RecPur.Fields("taxaccount").Value
                                If Not IsDBNull(RecPur.Fields("taxamount").Value) Then taxamt = taxamt + RecPur.Fields("taxamount").Value
                                RecPur.MoveNext()
                            Loop
                        End If
                    End If
                End If
                ' When the voucher changes, the previous voucher's optional-field row is written
                ' before the new voucher's first row. The series code stored with it supplies the
                ' field count from master1.v14.
                If prevvchcode <> -99999999999999 And prevvchcode <> RecACM.Fields("Vchcode").Value Then

                    If ReportFilters(14) = "Y" Then
                        recvchotherinfo = New ADODB.Recordset
                        recvchotherinfo = QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & prevseriescode & ") as noofop from vchotherinfo as m where m.vchcode=" & prevvchcode & "", 1)
                        cnt = 0
                        noofop = 0
                        opfield = ""

                        If recvchotherinfo.RecordCount > 0 Then
                            Do Until recvchotherinfo.EOF

                                ' var is shared with the current row, so it is blanked here as
                                ' well. This is harmless because the current row's cells are
                                ' written only after this block.
                                For Foot = 0 To 30
                                    var(Foot) = ""
                                Next

                                ' For each vchotherinfo row, op1 to opN are turned into names and
                                ' joined with " , "; with N=3 the result is "A , B , C". Setting
                                ' cnt=1 restarts the text, so with several rows the last one wins.
                                ' With N=0 the text from the previous row, or empty, stays.
                                noofop = recvchotherinfo.Fields("noofop").Value
                                For cnt = 1 To noofop

                                    If cnt = 1 Then
                                        opfield = MasterData.MasterOptFldCode2Name(recvchotherinfo.Fields("op" & cnt & "").Value)
                                    Else
                                        opfield = opfield & " , " & MasterData.MasterOptFldCode2Name(recvchotherinfo.Fields("op" & cnt & "").Value)

                                    End If


                                Next
                                recvchotherinfo.MoveNext()
                            Loop
                            ' The joined names go into column 2, under Party Name, as a single
                            ' green row for the voucher.
                            var(2) = opfield
                            lvitem = New ListViewItem(var)
                            lvitem.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(lvitem)
                        End If
                    End If
                End If
                ' Cell filling restarts at column 0 for the current line.
                updpos = 0

                If billsetflg = True Then
                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                        var(updpos) = appDspl(RecACM.Fields("dated").Value)
                    Else
                        var(updpos) = Format(RecACM.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    updpos = updpos + 1
                    var(updpos) = Trim(RecACM.Fields("vchno").Value)
                    updpos = updpos + 1
                    If ReportFilters(15) = "Y" Then
                        If Not IsDBNull(RecACM.Fields("PartyBillShip").Value) Then var(updpos) = RecACM.Fields("PartyBillShip").Value
                        updpos = updpos + 1
                    Else
                        If Not IsDBNull(RecACM.Fields("AccountName").Value) Then var(updpos) = RecACM.Fields("AccountName").Value
                        updpos = updpos + 1
                    End If

                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(RecACM.Fields("gsttinBillShip").Value) Then var(updpos) = RecACM.Fields("gsttinBillShip").Value
                            updpos = updpos + 1
                        Else
                            If Not IsDBNull(RecACM.Fields("GstNo").Value) Then var(updpos) = RecACM.Fields("GstNo").Value
                            updpos = updpos + 1
                        End If
                    End If
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(15) = "Y" Then
                            If Not IsDBNull(RecACM.Fields("mobilenoBillShip").Value) Then var(updpos) = RecACM.Fields("mobilenoBillShip").Value
                            updpos = updpos + 1
                        Else
                            If Not IsDBNull(RecACM.Fields("MobileNo").Value) Then var(updpos) = RecACM.Fields("MobileNo").Value
                            updpos = updpos + 1
                        End If
                    End If

                    If Not IsDBNull(RecACM.Fields("SalePurType").Value) Then var(updpos) = RecACM.Fields("SalePurType").Value
                    updpos = updpos + 1

                    ' Type 10 amounts are shown and totalled with their sign flipped. A blank
                    ' footer slot is set to 0 before adding, so the first voucher seeds it. For
                    ' Pakistan with the breakup on, no cell is written here, which matches the
                    ' column layout.
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters(11) = "N" Then
                            If RecACM.Fields("vchtype").Value = 10 Then
                                var(updpos) = FormatAmount2(RecACM.Fields("GrandTotal").Value * -1, 2)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("GrandTotal").Value * -1, 2)
                                End If
                            Else
                                var(updpos) = FormatAmount2(RecACM.Fields("GrandTotal").Value, 2)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("GrandTotal").Value, 2)
                                End If
                            End If
                            updpos = updpos + 1
                        End If
                    Else
                        If RecACM.Fields("vchtype").Value = 10 Then
                            var(updpos) = FormatAmount2(RecACM.Fields("GrandTotal").Value * -1, 2)
                            If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("GrandTotal").Value * -1, 2)
                            End If
                        Else
                            var(updpos) = FormatAmount2(RecACM.Fields("GrandTotal").Value, 2)
                            If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("GrandTotal").Value, 2)
                            End If
                        End If
                        updpos = updpos + 1
                    End If
                Else
                    ' Continuation lines get one blank for each leading column the header branch
                    ' would fill, under the same conditions, so the item cells stay aligned.
                    var(updpos) = ""
                    updpos = updpos + 1
                    var(updpos) = ""
                    updpos = updpos + 1
                    var(updpos) = ""
                    updpos = updpos + 1
                    If ReportFilters(9) = "Y" Then
                        var(updpos) = ""
                        updpos = updpos + 1
                    End If
                    If ReportFilters(10) = "Y" Then
                        var(updpos) = ""
                        updpos = updpos + 1
                    End If

                    var(updpos) = ""
                    updpos = updpos + 1
                    If ReportState.Comp_Country = "Pakistan" Then
                        If ReportFilters(11) = "N" Then
                            var(updpos) = ""
                            updpos = updpos + 1
                        End If

                    Else
                        var(updpos) = ""
                        updpos = updpos + 1

                    End If
                End If
                If ReportFilters(12) = "Y" Then
                    ' Item cells are written on every line. Unlike the voucher amounts, the Qty
                    ' and Rate footers add every line, rounded with FormatAmount2 to 2 places.
                    var(updpos) = RecACM.Fields("ItemName").Value
                    updpos = updpos + 1

                    If Not IsDBNull(RecACM.Fields("MaterialCentre").Value) Then var(updpos) = RecACM.Fields("MaterialCentre").Value
                    updpos = updpos + 1

                    var(updpos) = RoundQty2String(RecACM.Fields("qty").Value * -1, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("qty").Value * -1, 2)
                    updpos = updpos + 1
                    var(updpos) = FormatAmount2(RecACM.Fields("netamount").Value, InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("netamount").Value, 2)
                    updpos = updpos + 1
                End If

                ' The tax cells appear only on rows showing voucher cells. On repeated rows (slot
                ' 16 "Y") the footer additions are still skipped by the voucher-change test.
                If billsetflg = True Then
                    If ReportFilters(11) = "Y" Then
                        If ReportState.Comp_Country = "Pakistan" Then
                            ' For Pakistan, Tax Amt is filled from TotalSgstAmt. A NULL value
                            ' leaves the cell blank but still advances updpos, so the later cells
                            ' keep their columns.
                            If Not IsDBNull(RecACM.Fields("TotalTaxableAmt").Value) Then
                                var(updpos) = FormatAmount2(RecACM.Fields("TotalTaxableAmt").Value, InventorySettings.ItemPriceDecimal)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalTaxableAmt").Value, 2)
                                End If
                            End If
                            updpos = updpos + 1
                            If Not IsDBNull(RecACM.Fields("TotalSgstAmt").Value) Then
                                var(updpos) = FormatAmount2(RecACM.Fields("TotalSgstAmt").Value, InventorySettings.ItemPriceDecimal)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalSgstAmt").Value, 2)
                                End If
                            End If
                            updpos = updpos + 1
                            otheramtcess = 0
                            ' Other Amt follows the twdamt rule: type 2 subtracts the
                            ' tax-inclusive total from GrandTotal, and other types add it.
                            If RecACM.Fields("vchtype").Value = 2 Then
                                otheramtcess = CDbl(RecACM.Fields("GrandTotal").Value) + (twdamt * -1)

                            Else
                                otheramtcess = CDbl(RecACM.Fields("GrandTotal").Value) + twdamt
                                otheramtcess = otheramtcess
                            End If

                            var(updpos) = FormatAmount2(otheramtcess, InventorySettings.ItemPriceDecimal)
                            If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + otheramtcess, 2)
                            End If
                            updpos = updpos + 1
                            If RecACM.Fields("vchtype").Value = 10 Then
                                var(updpos) = FormatAmount2(RecACM.Fields("GrandTotal").Value * -1, 2)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("GrandTotal").Value * -1, 2)
                                End If
                            Else
                                var(updpos) = FormatAmount2(RecACM.Fields("GrandTotal").Value, 2)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("GrandTotal").Value, 2)
                                End If
                            End If
                            updpos = updpos + 1
                        Else
                            ' For non-India countries, the VAT Amt heading is filled from
                            ' TotalSgstAmt and Import Tax from TotalIgstAmt.
                            If ReportState.Comp_Country <> "India" Then
                                If Not IsDBNull(RecACM.Fields("TotalTaxableAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalTaxableAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalTaxableAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1

                                If Not IsDBNull(RecACM.Fields("TotalSgstAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalSgstAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalSgstAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1
                                If Not IsDBNull(RecACM.Fields("TotalIgstAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalIgstAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalIgstAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1
                            Else
                                If Not IsDBNull(RecACM.Fields("TotalTaxableAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalTaxableAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalTaxableAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1

                                If Not IsDBNull(RecACM.Fields("TotalIgstAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalIgstAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalIgstAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1

                                If Not IsDBNull(RecACM.Fields("TotalCgstAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalCgstAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalCgstAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1

                                If Not IsDBNull(RecACM.Fields("TotalSgstAmt").Value) Then
                                    var(updpos) = FormatAmount2(RecACM.Fields("TotalSgstAmt").Value, InventorySettings.ItemPriceDecimal)
                                    If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                        If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                        Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalSgstAmt").Value, 2)
                                    End If
                                End If
                                updpos = updpos + 1
                                ' This uses the same two-flag test as the column setup. If the two
                                ' tests drift apart, every later cell shifts one column.
                                If ReportState.Comp_EnableCess = True Or GstInfoSettings.EnableCess = True Then
                                    If Not IsDBNull(RecACM.Fields("TotalCessAmt").Value) Then
                                        var(updpos) = FormatAmount2(RecACM.Fields("TotalCessAmt").Value, InventorySettings.ItemPriceDecimal)
                                        If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                            Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalCessAmt").Value, 2)
                                        End If
                                    End If
                                    updpos = updpos + 1
                                End If

                                If ReportState.Comp_EnableACess = True Or GstInfoSettings.EnableAddCess = True Then
                                    If Not IsDBNull(RecACM.Fields("TotalAcessAmt").Value) Then
                                        var(updpos) = FormatAmount2(RecACM.Fields("TotalAcessAmt").Value, InventorySettings.ItemPriceDecimal)
                                        If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                            If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                            Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + RecACM.Fields("TotalAcessAmt").Value, 2)
                                        End If
                                    End If
                                    updpos = updpos + 1
                                End If
                                otheramtcess = 0
                                If RecACM.Fields("vchtype").Value = 2 Then
                                    otheramtcess = CDbl(RecACM.Fields("GrandTotal").Value) + (twdamt * -1)

                                Else
                                    otheramtcess = CDbl(RecACM.Fields("GrandTotal").Value) + twdamt
                                    otheramtcess = otheramtcess
                                End If

                                var(updpos) = FormatAmount2(otheramtcess, InventorySettings.ItemPriceDecimal)
                                If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                    If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                    Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + otheramtcess, 2)
                                End If
                                updpos = updpos + 1
                            End If
                        End If
                    End If

                    ' salacc, salamt, taxacc and taxamt were computed on the voucher's first row
                    ' and kept, so repeated rows show the same figures. Amounts are sign-flipped,
                    ' so a stored sum of -800 shows as 800.
                    If ReportFilters(13) = "Y" Then
                        If Not IsDBNull(salacc) Then
                            var(updpos) = salacc
                            updpos = updpos + 1
                        Else
                            var(updpos) = ""
                            updpos = updpos + 1
                        End If
                        If Not IsDBNull(salamt) Then
                            var(updpos) = FormatAmount2(salamt * -1, InventorySettings.ItemPriceDecimal)
                            If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + salamt * -1, 2)
                            End If
                            updpos = updpos + 1
                        Else
                            var(updpos) = ""
                            updpos = updpos + 1
                        End If

                        If Not IsDBNull(taxacc) Then
                            var(updpos) = taxacc
                            updpos = updpos + 1
                        Else
                            var(updpos) = ""
                            updpos = updpos + 1
                        End If
                        If Not IsDBNull(taxamt) Then
                            var(updpos) = FormatAmount2(taxamt * -1, InventorySettings.ItemPriceDecimal)
                            If prevvchcode <> RecACM.Fields("Vchcode").Value Then
                                If Len(Trim(Throw_Total_Footer(updpos))) = 0 Then Throw_Total_Footer(updpos) = 0
                                Throw_Total_Footer(updpos) = FormatAmount2(Throw_Total_Footer(updpos) + taxamt * -1, 2)
                            End If
                            updpos = updpos + 1
                        Else
                            var(updpos) = ""
                            updpos = updpos + 1
                        End If
                    End If

                End If

                ' The previous-voucher markers are updated only after all of this row's tests.
                ' Moving this earlier would make every test see the same voucher, and no footer
                ' totals would be added.
                prevvchcode = RecACM.Fields("Vchcode").Value
                prevseriescode = RecACM.Fields("seriescode").Value
                lvitem = New ListViewItem(var)
                ' The tag holds the voucher code, type and series code, each followed by a
                ' semicolon, as in "1523;2;7;".
                lvitem.Tag = RecACM.Fields("Vchcode").Value & ";" & RecACM.Fields("vchtype").Value & ";" & RecACM.Fields("seriescode").Value & ";"
                ' Maroon marks exactly the rows that the slot 19 "N" filter would drop: v40 is 0
                ' and ApprovalStatus is not 0.
                If ReportFilters(19) = "Y" And RecACM.Fields("vchaproval").Value = 0 And RecACM.Fields("vchaproval1").Value <> 0 Then lvitem.ForeColor = Drawing.Color.Maroon
                MastList.Items.Add(lvitem)
                RecACM.MoveNext()
            Loop
        End If
        ' The in-loop block writes a voucher's optional-field row only when the next voucher
        ' starts, so the last voucher is handled here. If no rows were read, the sentinel codes
        ' are used.
        If ReportFilters(14) = "Y" Then
            recvchotherinfo = New ADODB.Recordset
            recvchotherinfo = QueryExecutor.RunSqlQueryReturn("select * ,(select v14 from master1 as m where m.code=" & prevseriescode & ") as noofop from vchotherinfo as m where m.vchcode=" & prevvchcode & "", 1)
            cnt = 0
            noofop = 0
            opfield = ""

            If recvchotherinfo.RecordCount > 0 Then
                Do Until recvchotherinfo.EOF

                    For Foot = 0 To 30
                        var(Foot) = ""
                    Next

                    noofop = recvchotherinfo.Fields("noofop").Value
                    For cnt = 1 To noofop

                        If cnt = 1 Then
                            opfield = MasterData.MasterOptFldCode2Name(recvchotherinfo.Fields("op" & cnt & "").Value)
                        Else
                            opfield = opfield & " , " & MasterData.MasterOptFldCode2Name(recvchotherinfo.Fields("op" & cnt & "").Value)

                        End If


                    Next
                    recvchotherinfo.MoveNext()
                Loop
                var(2) = opfield
                lvitem = New ListViewItem(var)
                lvitem.ForeColor = System.Drawing.Color.Green
                MastList.Items.Add(lvitem)
            End If
        End If

        ' Both state flags end raised and the progress bar is hidden. The raised reportAbort
        ' remains in force for any later call until something else clears it.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
