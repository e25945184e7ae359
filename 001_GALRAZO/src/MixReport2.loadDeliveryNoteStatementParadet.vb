' Builds the delivery-note adjustment statement for one item and party. It reads the parameter
' configuration of the item's group, then lays out the list columns and header labels from it.
' Next it runs one grouped query over rectype 6 lines of vchitemref within the chosen reference
' code and date range, and adds one list row per voucher and parameter combination. Filters arrive
' by position in ReportFilters (party, item, MC flag and name, reference code, from and to dates,
' party-name column, unit, amount flag, five parameter names), so the caller's index order must
' match. Column totals build up in Throw_Total_Footer at the same index as each cell. The shared
' flags AppGlobals.reportAbort and tmpentercnt, with the ByRef ReportReload, coordinate stopping
' and reloading with the form, and every normal path finishes at lstEntry.
Imports ADODB
Partial Public Class MixReport2

    ''' <summary>
    ''' Most ByRef arguments are form controls written directly. ReportReload is both read and set
    ''' here, so a later call with RefreshReport ticked only stops and tidies instead of reloading.
    ''' Throw_Total_Footer must be indexable up to the amount column, which is index 11 when three
    ''' fixed columns, five parameters and three quantities precede it.
    ''' </summary>
    Sub loadDeliveryNoteStatementParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Supplies every name-to-code lookup below: MasterName2Code is called with 6 for the item
        ' name, 2 for the party name and 11 for the MC name.
        Dim BillPara As GALRAZO.MasterService = MasterData
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between ConvertToCompanyDate and
        ' a plain dd-MM-yyyy format for the header dates and every row date.
        Const CompCDT As String = CompanyDateTypeAD
        ' One-based count of rows handled so far, used as the numerator of the progress
        ' percentage.
        Dim PrgressCnt As Integer

        Dim ParaRecordSet As ADODB.Recordset
        Dim BillParaGroup As MasterConfig.udtMasterItemGrp
        Dim n As Integer
        Dim DynStr As String
        ' Amount derived for the current row from its quantity and the type 11 rate. It is reset
        ' before each row, so a row with a null quantity shows 0.
        Dim AdjVal As System.Double
        Dim AmtAdjVal As System.Double

        ' Cell texts for one list row. Each index matches the position of the column added for it
        ' below.
        Dim StrArr() As String

        ' If a load has already run and RefreshReport is ticked, this call only sets the shared
        ' flags, hides the progress bar and jumps to lstEntry. Nothing is queried or rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo lstEntry
        End If
        ' Marks that a load has happened, so the check above can short-circuit the next call while
        ' RefreshReport stays ticked.
        ReportReload = True

        ' AdjVal is reset again for each row; this start value only matters when no row is read.
        AdjVal = 0
        AmtAdjVal = 0


        ' Columns are cleared as well as items because the column set depends on this run's
        ' parameter count, unit and amount options.
        LableHading.Text = "Delivery Note Statement - Adjustment Details with Parameters"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The header and footer labels and the totals array are handed over here before the row
        ' loop starts adding into Throw_Total_Footer.
        Call ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Call ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        With MasterSettings
            ' Turns the item name in ReportFilters(1) into its code, takes that item's parameter
            ' group and loads the group record. Its ParameterConfigType decides which
            ' configuration row is read and which group code the parameter lookups use.
            BillParaGroup = .LoadItemGrpMaster(BillPara.MasterCode2ParGrpCode(BillPara.MasterName2Code(ReportFilters(1), 6, 0)))
        End With


        ' Type 0 reads the configuration stored under item group code -1. Any other type reads the
        ' row for the parent group of the item's master1 record, with the item code written into
        ' the SQL text.
        If BillParaGroup.ParameterConfigType = 0 Then
            DynStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            DynStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & ")"
        End If

        ParaRecordSet = New ADODB.Recordset
        ' The recordset created on the line above is replaced by the one RunSqlQueryReturn
        ' returns.
        ParaRecordSet = QueryExecutor.RunSqlQueryReturn(DynStr, 1)

        Dim ParaStrCode As Integer
        ' Each configuration row adds the full column set and runs the statement query once. The
        ' current row's numberofparameter also sets how many para fields each data row reads.
        Do While Not ParaRecordSet.EOF

            ' Columns 0 to 2 are fixed (date, party, voucher number with type) and match StrArr
            ' indexes 0 to 2.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)

            ' Adds one P column per configured parameter, headed with the configured name. A count
            ' of 0 adds no P column and, in the row loop, reads no para field.
            If ParaRecordSet.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & ParaRecordSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaRecordSet.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & ParaRecordSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaRecordSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)

            ElseIf ParaRecordSet.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & ParaRecordSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaRecordSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaRecordSet.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)

            ElseIf ParaRecordSet.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & ParaRecordSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaRecordSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaRecordSet.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaRecordSet.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)

            ElseIf ParaRecordSet.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & ParaRecordSet.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaRecordSet.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaRecordSet.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaRecordSet.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & ParaRecordSet.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If

            ' Unit 'All' shows main, alternate and sub quantities side by side. Any other unit
            ' shows the single quantity that the query returns as qty1.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If

            ' The amount column appears only when ReportFilters(9) is 'Y'. The row loop applies
            ' the same test, so cells stay under the right headers.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
            End If
            ' Remarks is always the last column; each row fills it with an empty string.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            ' ReportFilters(8) is shown as typed. Each parameter filter is shown by the name
            ' MasterParameterCode2Name returns for the entered value.
            Lbl_Header2.Text = "Unit : " & ReportFilters(8) & ", Para1:" & BillPara.MasterParameterCode2Name(ReportFilters(10)) & ", Para2:" & BillPara.MasterParameterCode2Name(ReportFilters(11)) & ", Para3:" & BillPara.MasterParameterCode2Name(ReportFilters(12)) & ", Para4:" & BillPara.MasterParameterCode2Name(ReportFilters(13)) & ", Para5:" & BillPara.MasterParameterCode2Name(ReportFilters(14)) & ""
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ' Same date-format choice as the row dates, applied to the From and To filters.
            If AppGlobals.Comp_CompanyDateType = CompCDT Then Lbl_Header5.Text = "From : " & ConvertToCompanyDate(ReportFilters(5)) & " To : " & ConvertToCompanyDate(ReportFilters(6)) Else Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")

            ' ReportFilters(2) = 'Y' limits the query to the MC named in ReportFilters(3).
            ' Otherwise each row's sums follow that row's own MC.
            If ReportFilters(2) = "Y" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "All MCs"
            End If


            ' Holds 41 slots. The widest row uses 13 of them (3 fixed, 5 parameters, 3 quantities,
            ' amount, remarks).
            ReDim StrArr(40)

            Dim ItemLine As ListViewItem
            Dim StockRs As ADODB.Recordset
            Dim StockStr As String
            ' Collects the optional para1 to para5 conditions added after the WHERE clause. The
            ' initializer runs on every pass of the outer loop, so each configuration row starts
            ' empty.
            Dim ParaDynStr As String = ""

            ' Besides the grouping columns it selects two lookups. pname reads, for the party, the
            ' master1 column named by ReportFilters(7), and series reads the voucher's seriescode
            ' from tran1. ReportFilters(7) is inserted as a column name, so it must be one.
            StockStr = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,mccode,partycode,para1,para2,para3,para4,para5,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"

            ' Every sum below matches rectype 6 lines with the same reference code, item, party
            ' and date range and with all five para values equal to the outer row's. Method 2 sums
            ' on vouchers other than type 11 feed the Adj. Qty cells. Method 1 sums on type 11
            ' vouchers give the totals and amount used for the rate.
            If ReportFilters(2) = "Y" Then
                If ReportFilters(8) = "All" Then
                    ' In this MC-specific branch each subquery uses the fixed code of the MC in
                    ' ReportFilters(3). The three method 2 sums here are also tied to the outer
                    ' row's voucher through vchcode.
                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as mqty1,"

                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as aqty1,"

                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as sqty1,"

                    ' The t-prefixed totals have no vchcode match. They cover every type 11 line
                    ' in the range with the same parameters, not only the current voucher.
                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tmqty1,"

                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as taqty1,"

                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    ' Single-unit branches return the chosen unit's column (Mainqty, AltQty or
                    ' SubQty) as qty1 and its type 11 total as tqty1. The row loop then reads the
                    ' same two names whatever the unit.
                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as qty1,"

                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as qty1,"

                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as qty1,"

                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tqty1"
                End If

                ' Begins with its own comma because each unit branch ends its last column without
                ' one. amt sums the amount of the same type 11 lines that tmqty1 or tqty1 counts,
                ' so amt divided by that total is an amount per unit of quantity.
                StockStr = StockStr & ",(select sum(amount) from vchitemref as ip where ip.rectype in(6) and ip.mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & " and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as amt"

                ' Outer filter: rectype 6 lines for the reference code, date range, item and
                ' party. ReportFilters(4) is inserted without quotes, so it must already be a
                ' numeric code.
                StockStr = StockStr & "  from vchitemref where refcode=" & ReportFilters(4) & " and rectype in(6) and  dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & ""
                ' Only this branch limits the outer rows to one MC.
                StockStr = StockStr & " and mccode=" & BillPara.MasterName2Code(ReportFilters(3), 11, 0) & ""
                ' Each non-empty name in ReportFilters(10) to (14) is looked up against its
                ' parameter number 1 to 5. Group -1 is passed for type 0 configuration; the item's
                ' parameter group is passed otherwise.
                If BillParaGroup.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        ' When the lookup returns 0, the typed text is compared as is. Otherwise
                        ' the column is compared with the marker '@#@#@#' followed by the code, so
                        ' code 17 gives para1 = '@#@#@#17'.
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para1 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para2 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para3 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para4 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para5 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                Else
                    ' Repeats the item-to-group lookup used for BillParaGroup to get the group
                    ' code that MasterParaName2Code expects.
                    Dim pgrp As Long = BillPara.MasterCode2ParGrpCode(BillPara.MasterName2Code(ReportFilters(1), 6, 0))
                    If ReportFilters(10) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(10), 1, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para1 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(11), 2, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para2 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(12), 3, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para3 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(13), 4, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para4 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(14), 5, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para5 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                End If
            Else
                ' All-MC branch: the same subqueries, but each matches the outer row's own mccode
                ' instead of a fixed MC, so quantities, totals and rates are worked out per MC.
                If ReportFilters(8) = "All" Then
                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=vchitemref.mccode and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as mqty1,"

                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=vchitemref.mccode and ip.vchtype<>11   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as aqty1,"

                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=vchitemref.mccode and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as sqty1,"

                    ' As in the other branch, the type 11 totals leave out the vchcode match and
                    ' cover the whole range for that MC and parameter set.
                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tmqty1,"

                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as taqty1,"

                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=vchitemref.mccode and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as qty1,"

                    StockStr = StockStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as qty1,"

                    StockStr = StockStr & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.vchcode=vchitemref.vchcode " & " and ip.mccode=vchitemref.mccode and ip.vchtype<>11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=2) as qty1,"

                    StockStr = StockStr & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as tqty1"
                End If

                ' amt follows the row's MC here too, matching the tmqty1 or tqty1 of this branch.
                StockStr = StockStr & ",(select sum(amount) from vchitemref as ip where ip.rectype in(6) and ip.mccode=vchitemref.mccode and ip.vchtype=11  " & " and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & " and ip.dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and ip.method=1) as amt"

                ' No mccode condition here, so lines of every MC are returned and the GROUP BY
                ' splits them by mccode.
                StockStr = StockStr & "  from vchitemref where refcode=" & ReportFilters(4) & " and rectype in(6) and  dated>=" & DateToSqlNum(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & DateToSqlNum(CDate(ReportFilters(6)), 0, False) & " and itemcode=" & BillPara.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & BillPara.MasterName2Code(ReportFilters(0), 2, 0) & ""

                ' Same parameter filtering as the MC-specific branch, built into the same
                ' ParaDynStr.
                If BillParaGroup.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para1 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para2 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para3 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para4 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para5 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                Else
                    Dim pgrp As Long = BillPara.MasterCode2ParGrpCode(BillPara.MasterName2Code(ReportFilters(1), 6, 0))
                    If ReportFilters(10) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(10), 1, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para1 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(11), 2, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para2 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(12), 3, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para3 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(13), 4, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para4 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                    If ReportFilters(14) <> "" Then
                        ParaStrCode = BillPara.MasterParaName2Code(ReportFilters(14), 5, 0, pgrp)
                        If ParaStrCode = 0 Then
                            ParaDynStr = ParaDynStr & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            ParaDynStr = ParaDynStr & " and para5 = " & "'@#@#@#" & ParaStrCode & "'"
                        End If
                    End If
                End If
            End If
            ' Grouping by every non-aggregated column merges lines of one voucher that share MC,
            ' party and parameters into a single row. Rows come out ordered by date, then voucher
            ' code, number and reference.
            StockStr = StockStr & ParaDynStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,mccode,partycode,para1,para2,para3,para4,para5 order by dated,vchcode,vchno,refcode"
            StockRs = New ADODB.Recordset
            ' Opened with the same option as the configuration query. Its RecordCount is the
            ' denominator of the progress percentage.
            StockRs = QueryExecutor.RunSqlQueryReturn(StockStr, 1)
            PrgressCnt = 1
            Do While Not StockRs.EOF
                ' Checked before each row. lstEntry sets reportAbort to True on every exit, so the
                ' caller must reset it before the next load or this loop stops at the first row.
                If AppGlobals.reportAbort Then GoTo lstEntry
                ' Row 3 of 8 gives 37.5, which the Integer Value stores as 38; the last row gives
                ' exactly 100.
                PrgressBar.Value = (PrgressCnt / StockRs.RecordCount) * 100
                PrgressCnt = PrgressCnt + 1
                ' Starts at 0 so a row whose quantity is null, or has no type 11 total, shows an
                ' amount of 0.
                AdjVal = 0
                ' Slots 0 to 15 are blanked because a null quantity leaves its cell unset, so a
                ' previous row's text must not remain.
                StrArr(0) = ""
                StrArr(1) = ""
                StrArr(2) = ""
                StrArr(3) = ""
                StrArr(4) = ""
                StrArr(5) = ""
                StrArr(6) = ""
                StrArr(7) = ""
                StrArr(8) = ""
                StrArr(9) = ""
                StrArr(10) = ""
                StrArr(11) = ""
                StrArr(12) = ""
                StrArr(13) = ""
                StrArr(14) = ""
                StrArr(15) = ""
                ' n is the running column index shared by StrArr and Throw_Total_Footer, so each
                ' total lands under its own column.
                n = 0
                If AppGlobals.Comp_CompanyDateType = CompCDT Then
                    StrArr(n) = ConvertToCompanyDate(StockRs.Fields("dated").Value)
                Else
                    StrArr(n) = Format(StockRs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                n = n + 1
                StrArr(n) = StockRs.Fields("pname").Value
                n = n + 1
                ' Adj. By cell: the trimmed voucher number and the short name of its voucher type,
                ' joined by a slash.
                StrArr(n) = Trim(StockRs.Fields("vchno").Value) & "/" & BillPara.Vchtype2ShortName(StockRs.Fields("vchtype").Value)

                n = n + 1
                ' Reads para1 up to paraN in the order of the P columns. With 3 parameters this
                ' fills indexes 3, 4 and 5 and leaves n at 6.
                For ParaNo As Integer = 1 To ParaRecordSet.Fields("numberofparameter").Value
                    StrArr(n) = StockRs.Fields("para" & ParaNo).Value
                    n = n + 1
                Next

                ' Quantities are shown and totalled with their sign flipped. In the All case the
                ' amount uses only the main quantity: amt divided by tmqty1, times mqty1.
                If ReportFilters(8) = "All" Then

                    StrArr(n) = FormatDecimal(StockRs.Fields("mqty1").Value * -1, 2)
                    ' An empty footer slot is seeded with 0 so the addition below is numeric. The
                    ' total is stored back as formatted text and converted again on the next row.
                    If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                    Throw_Total_Footer(n) = FormatDecimal(Throw_Total_Footer(n) + CDbl(StockRs.Fields("mqty1").Value * -1), 2)
                    n = n + 1

                    StrArr(n) = FormatDecimal(StockRs.Fields("aqty1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                    Throw_Total_Footer(n) = FormatDecimal(Throw_Total_Footer(n) + CDbl(StockRs.Fields("aqty1").Value * -1), 2)
                    n = n + 1

                    StrArr(n) = FormatDecimal(StockRs.Fields("sqty1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                    Throw_Total_Footer(n) = FormatDecimal(Throw_Total_Footer(n) + CDbl(StockRs.Fields("sqty1").Value * -1), 2)
                    n = n + 1
                    ' With no challan line in the range (tmqty1 null) the amount is 0.
                    If IsDBNull(StockRs.Fields("tmqty1").Value) Then AdjVal = 0 Else AdjVal = ((StockRs.Fields("amt").Value / StockRs.Fields("tmqty1").Value) * StockRs.Fields("mqty1").Value)
                Else
                    ' A null qty1 leaves the cell blank and AdjVal at 0. n still advances below,
                    ' so later cells keep their columns.
                    If IsDBNull(StockRs.Fields("qty1").Value) = False Then
                        StrArr(n) = FormatDecimal(StockRs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                        Throw_Total_Footer(n) = FormatDecimal(Throw_Total_Footer(n) + CDbl(StockRs.Fields("qty1").Value * -1), 2)
                        ' With no challan line in the range (tqty1 null) the amount is 0.
                        If IsDBNull(StockRs.Fields("tqty1").Value) Then AdjVal = 0 Else AdjVal = ((StockRs.Fields("amt").Value / StockRs.Fields("tqty1").Value) * StockRs.Fields("qty1").Value)
                    End If
                    n = n + 1
                End If

                ' Shows the absolute value of AdjVal. For example, amt 500 over tqty1 100 gives a
                ' rate of 5, and qty1 of -20 gives AdjVal -100, shown and totalled as 100.
                If ReportFilters(9) = "Y" Then
                    If AdjVal < 0 Then
                        StrArr(n) = FormatDecimal(AdjVal * -1, 2)
                        If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                        Throw_Total_Footer(n) = FormatDecimal(Throw_Total_Footer(n) + (AdjVal * -1), 2)
                        n = n + 1
                    Else
                        StrArr(n) = FormatDecimal(AdjVal, 2)
                        If Len(Trim(Throw_Total_Footer(n))) = 0 Then Throw_Total_Footer(n) = 0
                        Throw_Total_Footer(n) = FormatDecimal(Throw_Total_Footer(n) + (AdjVal), 2)
                        n = n + 1
                    End If
                End If
                ' Remarks cell. After it, n is one past the last column used.
                StrArr(n) = ""
                n = n + 1
                ' Built from StrArr, whose leading cells line up with the columns added for this
                ' configuration row.
                ItemLine = New ListViewItem(StrArr)
                ' Tag carries the voucher code, series and voucher type, each followed by a
                ' semicolon, for code that reads the selected row.
                ItemLine.Tag = StockRs.Fields("vchcode").Value & ";" & StockRs.Fields("series").Value & ";" & StockRs.Fields("vchtype").Value & ";"
                MastList.Items.Add(ItemLine)
                ' Advances the data rows. Any exit other than end of data goes through the abort
                ' check at the top of the loop.
                StockRs.MoveNext()

            Loop
            ' Moves to the next configuration row. With more than one row, the columns and data
            ' rows are added again for each.
            ParaRecordSet.MoveNext()
        Loop

' Reached after normal completion, an abort or the early refresh exit. It sets detail view with
' grid lines and full-row selection and applies CustomSizeColumn under this report's key string.
lstEntry:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call CustomSizeColumn("DeliveryNoteStatementParadet", MastList)

        ' Leaves both shared flags True on every exit, the same state the early-refresh path sets.
        ' DoEvents lets the form repaint with the progress bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
