' Builds a ListView report of pending quantities for one item, reference, party, MC, bin and five
' parameter values, under either an indent or a purchase quotation heading chosen by a record-type
' filter. The single method reads its inputs from positional entries of ReportFilters, sets the
' header labels and column layout, and assembles one UNION ALL query. The first half of that query
' returns method=1 rows carrying filter-wide totals; the second half returns method=2 rows
' carrying per-voucher adjustments. A loop turns each row into a list item, carries a running
' pending balance across method=2 rows, and adds column totals into Throw_Total_Footer by column
' index. AppGlobals flags govern cancellation and are left set when the method ends.
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class MixReport3


    ''' <summary>
    ''' Fills MastList from ReportFilters. Its positions are read as: 0 party name, 1 reference
    ''' number, 2 item name, 3 and 4 start and end dates, 5 "Due" to filter on due date instead of
    ''' voucher date, 6 unit mode ("All", "Main", "Alternate" or "Sub"), 7 "Y" to show price and
    ''' amount, 8 reference code, 9 record type (10 or 16), 10 MC name, 11 bin name, 12 to 16 the
    ''' five parameter values. The header and footer labels are rewritten. ReportReload is a flag
    ''' kept by the caller across calls and updated here.
    ''' </summary>
    Public Sub loadPurcQuotationsItemParaWiseDet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts rows read so far; the progress bar percentage is taken from this count.
        Dim ibrecor As Integer

        ' Skip path: when the box is ticked and an earlier call already loaded the report, nothing
        ' is requeried, the list keeps its current rows, and only the closing flags and progress
        ' bar are reset. Example: a first call with ReportReload False takes the Else branch and
        ' sets it True, so a second call with the box ticked stops here. With the box unticked,
        ' every call rebuilds the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These are the same closing steps run after a full load, so the shared globals end in
            ' the same state whichever branch ran.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False

            ' Lets the form process pending messages, so the hidden progress bar is repainted
            ' before control returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before loading, so the next call made with RefreshReport ticked takes the skip
            ' path above.
            ReportReload = True

            Dim vchtypes As Long
            Dim PartyCode As Long
            ' Record type 10 is reported under the indent heading with voucher type 31, and 16
            ' under the purchase quotation heading with voucher type 27. The party name is
            ' resolved to a code with a different master kind in each case. For any other record
            ' type, vchtypes and PartyCode stay 0 and the heading keeps whatever text it had.
            If ReportFilters.Item(9) = 10 Then
                LableHading.Text = "Pending Indent Details"
                vchtypes = 31
                PartyCode = MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0)
            ElseIf ReportFilters.Item(9) = 16 Then
                LableHading.Text = "Pending Purchase Quotation Details"
                vchtypes = 27
                PartyCode = MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0)
            End If


            ' Items and columns are both cleared because the column set depends on the unit mode
            ' and on the inventory settings, which can differ between calls. Leftover columns
            ' would not line up with the cells each row writes.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer array go through SetReportFootersDisable
            ' before any row is added. Totals below are added onto whatever Throw_Total_Footer
            ' holds after this, and a blank slot is treated as 0.
            SetReportFootersDisable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            SetReportFootersDisable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The five fixed columns come first, so quantity cells always start at index 5. The
            ' row loop writes cells in the same order as these headers, and Throw_Total_Footer
            ' uses the column index as its slot.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode the main group always appears, while the alternate and sub groups
            ' appear only when their decimal settings are -1. Price is added to each group when
            ' Item(7) is "Y", and Amount appears only with the sub group. Example with both
            ' settings -1 and "Y": 5 fixed + 5 main + 5 alternate + 6 sub = 21 columns. With
            ' neither setting but "Y": 5 + 5 = 10 columns.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                If InventorySettings.AltQtyDecimal = -1 Then
                    MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Alt Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    End If
                End If
                If InventorySettings.SubUnitDecimal = -1 Then
                    MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sub Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                    If ReportFilters.Item(7) = "Y" Then
                        MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If
                End If
            Else

                ' Each single-unit mode gets one group of four quantity columns, plus Price and
                ' Amount when Item(7) is "Y". Which unit fills the group is decided later by the
                ' quantity expression the query selects.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Date_English companies see the range converted through ConvDateE2V, and other
            ' companies see dd-MM-yyyy. Only the label changes; the query always builds its date
            ' literals with FormatDateForDatabase.
            If AppGlobals.Comp_CompanyDateType = Date_English Then
                Lbl_Header2.Text = "From : " & ConvDateE2V(CDate(ReportFilters.Item(3))) & " To : " + ConvDateE2V(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & VB.Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " + VB.Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If

            ' The five parameter filters pass through MasterParameterCode2Name for display only;
            ' the query compares the raw filter values. The bin name is shown only when bins are
            ' enabled, although the query below filters on bin code either way.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters.Item(11) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters.Item(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) + ", Para2:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(13)) + ", Para3:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(14)) + ", Para4:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(15)) + ", Para5:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(16)) + ""
            End If

            ' Item and MC names are shown exactly as given in the filters; the query resolves both
            ' to codes with MasterName2Code.
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)


            Dim sql As String

            ' One 41-slot buffer (0 to 40) is reused for every row. At most 21 cells are written
            ' per row (5 fixed plus three groups of five, plus one amount cell), so the higher
            ' slots stay empty.
            Dim arr(40) As String
            Dim lstitem As ListViewItem
            Dim cnt As Integer
            Dim ibno As Long
            ibno = -1
            Dim calfld1 As String

            ' Record type and reference code go through CLng up front so they are embedded as
            ' numbers; a non-numeric filter value throws here, before any query runs. The text
            ' filters have single quotes doubled so they can sit inside '...' literals, e.g. A'1
            ' becomes A''1.
            Dim recType As Long = CLng(ReportFilters.Item(9))
            Dim refCode As Long = CLng(ReportFilters.Item(8))
            Dim refNoSql As String = Replace(CStr(ReportFilters.Item(1)), "'", "''")
            Dim para1Sql As String = Replace(CStr(ReportFilters.Item(12)), "'", "''")
            Dim para2Sql As String = Replace(CStr(ReportFilters.Item(13)), "'", "''")
            Dim para3Sql As String = Replace(CStr(ReportFilters.Item(14)), "'", "''")
            Dim para4Sql As String = Replace(CStr(ReportFilters.Item(15)), "'", "''")
            Dim para5Sql As String = Replace(CStr(ReportFilters.Item(16)), "'", "''")

            'quotation date

            If ReportFilters.Item(5) = "Due" Then
                ' calfld1 limits every correlated subquery to the same date window as the outer
                ' rows, using duedate when Item(5) is "Due" and dated otherwise. The sums below
                ' therefore count only movements inside the report period.
                calfld1 = " and ip.duedate>=" & FormatDateForDatabase(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.duedate<=" & FormatDateForDatabase(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                calfld1 = " and ip.dated>=" & FormatDateForDatabase(CDate(ReportFilters.Item(3)), 0, False) & "  and ip.dated<=" & FormatDateForDatabase(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' First half of the union: one row per method=1 key group. series, Iname and pname are
            ' looked up per row from tran1 and master1 by voucher, item and party code.
            sql = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            'adjusted qty by order 
            'mqty1,tlmqty1,pmqty1,munit
            'aqty1,tlaqty1,paqty1,aunit
            'sqty1,tlsqty1,psqty1,sunit
            If ReportFilters.Item(6) = "All" Then
                ' In this half the quantity subqueries are not tied to the row's voucher. They sum
                ' method=1 quantity over the whole filter (voucher type, record type, item, MC,
                ' bin, reference code, parameters and dates). Every method=1 row therefore carries
                ' the same total; e.g. two lines of 60 and 40 both show 100. tlmqty1 and pmqty1
                ' are constant 0 so that both halves of the union have matching columns.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is found in two steps. The item's master1 row (mastertype 6)
                ' supplies a unit code in v1, and that code is looked up again in master1 for its
                ' name. The alternate and sub groups read v4 and v8 the same way.
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "


                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(6) = "Main" Then

                ' Single-unit modes return the same kind of total under the generic names qty1,
                ' tlqty1, pqty1 and unit, so the row loop reads one set of field names whichever
                ' unit was picked. Item(6) has to be one of the four handled values, because the
                ' loop reads either these fields or the grouped ones.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then

                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as qty1,0 as tlqty1,0 as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            End If


            ' amt totals the method=1 amount over the same filter; the row loop divides it by a
            ' quantity total to get a unit price.
            sql = sql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as amt,0 as tlamt"


            ' Outer filter for the first half: only method=1 rows of the chosen record and voucher
            ' types inside the date window. The lines below narrow it further to one item, MC,
            ' bin, party, parameter set, reference number and reference code.
            If ReportFilters.Item(5) = "Due" Then
                sql = sql & "  from vchitemref where  method=1 and rectype = " & recType & "  and vchtype in(" & vchtypes & ")  and duedate>=" & FormatDateForDatabase(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FormatDateForDatabase(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where  method=1 and rectype = " & recType & "  and vchtype in(" & vchtypes & ")  and dated>=" & FormatDateForDatabase(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateForDatabase(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If


            sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            sql = sql & " and partycode = " & PartyCode & " and para1='" & para1Sql & "' and para2='" & para2Sql & "' and para3='" & para3Sql & "' and para4='" & para4Sql & "' and para5='" & para5Sql & "'"
            sql = sql & " and refno = '" & refNoSql & "' and refcode =" & refCode & "  and rectype = " & recType & ""
            ' Grouping on every key column merges source rows with identical keys into one report
            ' line, and the subquery columns are computed once per group.
            sql = sql & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,vchcode,itemsrno,srno,refcode"


            ' UNION ALL keeps rows from both halves even when they are identical. Both halves must
            ' list the same number of columns in the same order, which is why the first half fills
            ' the tl and p slots with 0.
            sql = sql & " union all "

            'engg change 
            'already adj call from grntype 3 use in machine balance qty 
            sql = sql & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' Second half of the union: method=2 rows, with the same key columns and lookups as
            ' the first half.
            sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

            'method =2 minus value
            If ReportFilters.Item(6) = "All" Then

                ' Here mqty1 is the negated sum of method=2 main quantity for this row's own
                ' voucher (ip.vchcode matches), and has no voucher-type filter. Example: method=2
                ' lines in a voucher summing to -30 give mqty1 = 30.
                sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as mqty1,"
                'engg change use in machine balanc qty when called from grn balqty only 
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlmqty1,"
                ' pmqty1 sums main quantity for the same voucher across every method, since it has
                ' no method filter. tlmqty1, just above, repeats the first half's filter-wide
                ' method=1 total and is the starting point of the running balance.
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'" & calfld1 & ") as pmqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "


                ' The alternate quantity gets the same three sums: the negated per-voucher
                ' method=2 sum, the filter-wide method=1 total (tlaqty1), and the per-voucher sum
                ' over all methods.
                sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as aqty1,"
                'engg change use in machine balanc qty 
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlaqty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'" & calfld1 & ") as paqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "


                ' The sub quantity follows the same pattern as the main and alternate groups,
                ' under sqty1, tlsqty1 and psqty1.
                sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as sqty1,"
                'engg change use in machine balanc qty 
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlsqty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'" & calfld1 & ") as psqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(6) = "Main" Then

                ' Single-unit modes build the same three sums on the chosen quantity column, under
                ' the generic names qty1, tlqty1 and pqty1.
                sql = sql & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as qty1,"
                'engg change use in machine balanc qty 
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlqty1,"
                sql = sql & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'" & calfld1 & ") as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then

                sql = sql & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as qty1,"
                'engg change use in machine balanc qty 
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlqty1,"
                sql = sql & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'" & calfld1 & ") as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then

                sql = sql & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as qty1,"
                'engg change use in machine balanc qty 
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlqty1,"
                sql = sql & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'" & calfld1 & ") as pqty1,"
                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            End If


            ' amt is the negated method=2 amount for this voucher, and tlamt is the filter-wide
            ' method=1 amount. Adjustment rows in the loop price and value themselves from tlamt.
            sql = sql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=2 " & calfld1 & ") as amt,"
            sql = sql & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtypes & ")  and ip.rectype = " & recType & "  and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refCode & " and ip.para1='" & para1Sql & "' and ip.para2='" & para2Sql & "' and ip.para3='" & para3Sql & "' and ip.para4='" & para4Sql & "' and ip.para5='" & para5Sql & "'  and ip.method=1 " & calfld1 & ") as tlamt"

            ' Unlike the first half, this outer filter has no voucher-type restriction. Any
            ' method=2 row matching the item, MC, bin, party, parameters and reference is listed.
            If ReportFilters.Item(5) = "Due" Then
                sql = sql & "  from vchitemref where method=2 and rectype = " & recType & "  and duedate>=" & FormatDateForDatabase(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FormatDateForDatabase(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where method=2 and rectype = " & recType & " and dated>=" & FormatDateForDatabase(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatDateForDatabase(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            sql = sql & " and partycode = " & PartyCode & " and para1='" & para1Sql & "' and para2='" & para2Sql & "' and para3='" & para3Sql & "' and para4='" & para4Sql & "' and para5='" & para5Sql & "'"
            sql = sql & " and refno = '" & refNoSql & "' and refcode =" & refCode & "  and rectype = " & recType & ""
            sql = sql & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,vchcode,itemsrno,srno,refcode"

            ' tamt and Tltamt hold the non-negative amount used for pricing method=1 and method=2
            ' rows respectively.
            Dim tamt As Double
            Dim Tltamt As Double
            Dim Tmps1, Tmps, Tmps2, Tls2 As Double
            Dim Pls1, Tmpms, Tmpms1, Tls1 As Double
            Dim Pas1, Tmpas, Tmpas1, Tas1 As Double
            Dim Pss1, Tmpss, Tmpss1, Tss1 As Double

            ' Running-balance state: Pls1, Pas1, Pss1 and Tmps1 carry the pending main, alternate,
            ' sub and single-unit quantity from one method=2 row to the next. Tmpms, Tmpas, Tmpss
            ' and Tmps mark whether the first method=2 row has seeded them. All are zeroed once
            ' per call, so every method=2 row shares one balance in the order the recordset
            ' returns them.
            Tmps1 = 0
            Tmps = 0
            Tmps2 = 0
            Tls2 = 0
            Tltamt = 0
            tamt = 0
            Pls1 = 0
            Tmpms = 0
            Tmpms1 = 0
            Tls1 = 0
            Pas1 = 0
            Tmpas = 0
            Tmpas1 = 0
            Tas1 = 0
            Pss1 = 0
            Tmpss = 0
            Tmpss1 = 0
            Tss1 = 0


            Dim rsdis As New ADODB.Recordset
            ' The query result drives the loop, and its RecordCount is the divisor for the
            ' progress percentage.
            rsdis = QueryExecutor.RunSqlQueryReturn(sql, 1)

            ibrecor = 1

            Do While rsdis.EOF = False

                ' The loop stops as soon as AppGlobals.reportAbort is True. This method leaves the
                ' flag True on exit, so it has to be cleared before each load or no rows are
                ' added.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' Example: with 4 records the bar shows 25, 50, 75, 100. VB's / yields a Double,
                ' which is converted to the Integer Value on assignment; e.g. 2 of 3 gives 66.67,
                ' stored as 67.
                PrgressBar.Value = (ibrecor / rsdis.RecordCount) * 100
                ibrecor = ibrecor + 1
                ' arr is reused across rows, so slots 0 to 37 are cleared each pass. Without this,
                ' cells from the previous row would leak into a row that writes fewer cells.
                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                arr(4) = ""
                arr(5) = ""
                arr(6) = ""
                arr(7) = ""
                arr(8) = ""
                arr(9) = ""
                arr(10) = ""
                arr(11) = ""
                arr(12) = ""
                arr(13) = ""
                arr(14) = ""
                arr(15) = ""
                arr(16) = ""
                arr(17) = ""
                arr(18) = ""
                arr(19) = ""

                arr(20) = ""
                arr(21) = ""
                arr(22) = ""
                arr(23) = ""
                arr(24) = ""
                arr(25) = ""
                arr(26) = ""
                arr(27) = ""
                arr(28) = ""
                arr(29) = ""

                arr(30) = ""
                arr(31) = ""
                arr(32) = ""
                arr(33) = ""
                arr(34) = ""
                arr(35) = ""

                arr(36) = ""
                arr(37) = ""

                ' cnt is the next cell index. Each write is followed by an increment, so the
                ' position follows the header order built above.
                cnt = 0

                ' Method=1 rows are shown as source lines carrying the filter-wide totals; any
                ' other method value is handled as an adjustment row in the Else branch.
                If rsdis.Fields("method").Value = 1 Then

                    ' tamt is the absolute value of amt, or 0 when the sum is NULL because no rows
                    ' matched, so every price on this row is computed from a non-negative amount.
                    If IsDBNull(rsdis.Fields("amt").Value) Then
                        tamt = 0
                    Else
                        If rsdis.Fields("amt").Value < 0 Then
                            tamt = rsdis.Fields("amt").Value * -1
                        Else
                            tamt = rsdis.Fields("amt").Value
                        End If
                    End If

                    arr(cnt) = rsdis.Fields("refno").Value
                    cnt = cnt + 1
                    ' The date is formatted as dd-MM-yyyy here whatever the company date type,
                    ' unlike the header label.
                    arr(cnt) = Format((rsdis.Fields("dated").Value), "dd-MM-yyyy")
                    cnt = cnt + 1

                    ' A negative voucher code shows the reference number in the voucher-number
                    ' column in place of vchno.
                    If rsdis.Fields("vchcode").Value < 0 Then
                        arr(cnt) = Trim(rsdis.Fields("refno").Value)
                        cnt = cnt + 1
                    Else
                        arr(cnt) = Trim(rsdis.Fields("vchno").Value)
                        cnt = cnt + 1
                    End If

                    ' Vchtype2ShortName supplies the Type column text; the Particulars cell comes
                    ' from the party-name lookup in the query.
                    arr(cnt) = MasterData.Vchtype2ShortName(rsdis.Fields("vchtype").Value)
                    cnt = cnt + 1
                    arr(cnt) = rsdis.Fields("pname").Value
                    cnt = cnt + 1

                    If ReportFilters.Item(6) = "All" Then

                        'mqty1,tlmqty1,pmqty1,munit
                        'aqty1,tlaqty1,paqty1,aunit
                        'sqty1,tlsqty1,psqty1,sunit

                        arr(cnt) = rsdis.Fields("munit").Value
                        cnt = cnt + 1

                        ' The quantity cell and its footer slot share index cnt. A blank slot is
                        ' first set to 0 so CDbl can add to it, and the total is rounded to 2
                        ' places after each addition. Example: an empty slot plus rows of 12.5 and
                        ' 7.25 gives totals of 12.5 then 19.75.
                        arr(cnt) = FormatRound(rsdis.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If

                        Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("mqty1").Value), 2)
                        cnt = cnt + 1

                        ' The adjusted and pending columns stay blank on source rows; only
                        ' adjustment rows fill them.
                        arr(cnt) = ""
                        cnt = cnt + 1
                        arr(cnt) = ""
                        cnt = cnt + 1

                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the absolute amount over the total quantity; e.g. 5000 over
                            ' 100 gives 50.
                            arr(cnt) = FormatRound((tamt) / rsdis.Fields("mqty1").Value, 2)
                            cnt = cnt + 1
                        End If

                        If InventorySettings.AltQtyDecimal = -1 Then

                            ' The alternate group mirrors the main one. Its price divides the same
                            ' tamt by the alternate total, so it differs from the main price when
                            ' the units differ.
                            arr(cnt) = rsdis.Fields("aunit").Value
                            cnt = cnt + 1

                            arr(cnt) = FormatRound(rsdis.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("aqty1").Value), 2)
                            cnt = cnt + 1

                            arr(cnt) = ""
                            cnt = cnt + 1
                            arr(cnt) = ""
                            cnt = cnt + 1

                            If ReportFilters.Item(7) = "Y" Then
                                arr(cnt) = FormatRound((tamt) / rsdis.Fields("aqty1").Value, 2)
                                cnt = cnt + 1
                            End If

                        End If

                        If InventorySettings.SubUnitDecimal = -1 Then
                            ' The sub group also closes the row with the Amount cell, which is why
                            ' the Amount header is added only inside the sub group when Item(7) is
                            ' "Y".
                            arr(cnt) = rsdis.Fields("sunit").Value
                            cnt = cnt + 1

                            arr(cnt) = FormatRound(rsdis.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("sqty1").Value), 2)
                            cnt = cnt + 1

                            arr(cnt) = ""
                            cnt = cnt + 1

                            arr(cnt) = ""
                            cnt = cnt + 1

                            If ReportFilters.Item(7) = "Y" Then
                                arr(cnt) = FormatRound((tamt) / rsdis.Fields("sqty1").Value, 2)
                                cnt = cnt + 1

                                ' The footer adds the non-negative tamt, so the Amount total sums
                                ' absolute amounts of source rows.
                                arr(cnt) = FormatRound(tamt, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If

                                Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + tamt, 2)
                                cnt = cnt + 1
                            End If

                        End If


                    Else

                        ' Single-unit rows write one group from the generic unit and qty1 fields.
                        ' Price and Amount are added together when Item(7) is "Y", matching the
                        ' two headers added in that case.
                        arr(cnt) = rsdis.Fields("unit").Value
                        cnt = cnt + 1

                        arr(cnt) = FormatRound(rsdis.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If

                        Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("qty1").Value), 2)
                        cnt = cnt + 1

                        arr(cnt) = ""
                        cnt = cnt + 1
                        arr(cnt) = ""
                        cnt = cnt + 1

                        If ReportFilters.Item(7) = "Y" Then
                            arr(cnt) = FormatRound((tamt) / rsdis.Fields("qty1").Value, 2)
                            cnt = cnt + 1

                            arr(cnt) = FormatRound(tamt, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + tamt, 2)
                            cnt = cnt + 1
                        End If

                    End If


                    ' Tag holds the voucher code, series and voucher type joined by semicolons
                    ' with a trailing semicolon; e.g. 125;3;27; for voucher 125.
                    lstitem = New ListViewItem(arr)
                    lstitem.Tag = rsdis.Fields("vchcode").Value & ";" & rsdis.Fields("series").Value & ";" & rsdis.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lstitem)

                Else


                    ' Adjustment rows price and value themselves on tlamt, the filter-wide
                    ' method=1 amount, made non-negative and set to 0 when NULL.
                    If IsDBNull(rsdis.Fields("tlamt").Value) Then
                        Tltamt = 0
                    Else
                        If rsdis.Fields("tlamt").Value < 0 Then
                            Tltamt = rsdis.Fields("tlamt").Value * -1
                        Else
                            Tltamt = rsdis.Fields("tlamt").Value
                        End If
                    End If

                    arr(cnt) = rsdis.Fields("refno").Value
                    cnt = cnt + 1
                    ' The fixed cells are filled the same way as on source rows, so both kinds of
                    ' row line up under the same headers.
                    arr(cnt) = Format((rsdis.Fields("dated").Value), "dd-MM-yyyy")
                    cnt = cnt + 1

                    If rsdis.Fields("vchcode").Value < 0 Then
                        arr(cnt) = Trim(rsdis.Fields("refno").Value)
                        cnt = cnt + 1
                    Else
                        arr(cnt) = Trim(rsdis.Fields("vchno").Value)
                        cnt = cnt + 1
                    End If

                    arr(cnt) = MasterData.Vchtype2ShortName(rsdis.Fields("vchtype").Value)
                    cnt = cnt + 1
                    arr(cnt) = rsdis.Fields("pname").Value
                    cnt = cnt + 1

                    If ReportFilters.Item(6) = "All" Then

                        'mqty1,tlmqty1,pmqty1,munit
                        'aqty1,tlaqty1,paqty1,aunit
                        'sqty1,tlsqty1,psqty1,sunit

                        arr(cnt) = rsdis.Fields("munit").Value
                        cnt = cnt + 1


                        ' The Qty column is left blank on adjustment rows. The adjusted quantity
                        ' goes in the next cell as an absolute value, and its footer slot sums
                        ' those absolute values.
                        arr(cnt) = ""
                        cnt = cnt + 1

                        If rsdis.Fields("mqty1").Value < 0 Then
                            arr(cnt) = FormatRound(rsdis.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("mqty1").Value * -1), 2)
                            cnt = cnt + 1
                        Else
                            arr(cnt) = FormatRound(rsdis.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("mqty1").Value), 2)
                            cnt = cnt + 1
                        End If


                        ' Tls1 is the filter-wide main total; NULL (no method=1 rows) counts as 0.
                        If IsDBNull(rsdis.Fields("tlmqty1").Value) Then
                            Tls1 = 0
                        Else
                            Tls1 = rsdis.Fields("tlmqty1").Value
                        End If
                        ' The sign is flipped in the recordset field itself, and the lines below
                        ' read the flipped value. The first adjustment row seeds the balance from
                        ' the total, and later rows add to the carried balance. Example: total 100
                        ' with rows returning mqty1 30 then 20 gives fields of -30 and -20, and
                        ' balances of 70 then 50.
                        rsdis.Fields("mqty1").Value = rsdis.Fields("mqty1").Value * -1
                        If Tmpms = 0 Then
                            Pls1 = Tls1 + rsdis.Fields("mqty1").Value
                            Tmpms = 1
                        Else
                            Tmpms1 = Pls1 + rsdis.Fields("mqty1").Value
                            Pls1 = Tmpms1
                        End If

                        ' The pending cell shows the absolute balance, but Pls1 keeps its sign for
                        ' the next row and for the amount cell at the end of this branch.
                        If Pls1 < 0 Then
                            arr(cnt) = FormatRound(Pls1 * -1, 2)
                            cnt = cnt + 1
                        Else
                            arr(cnt) = FormatRound(Pls1, 2)
                            cnt = cnt + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The price divides the non-negative total amount by the raw tlmqty1
                            ' field, giving the same unit price on every adjustment row of the
                            ' filter.
                            arr(cnt) = FormatRound((Tltamt) / rsdis.Fields("tlmqty1").Value, 2)
                            cnt = cnt + 1

                        End If

                        If InventorySettings.AltQtyDecimal = -1 Then

                            ' The alternate group of an adjustment row follows the main pattern:
                            ' the unit, a blank Qty cell, then the absolute adjusted quantity with
                            ' its footer.
                            arr(cnt) = rsdis.Fields("aunit").Value
                            cnt = cnt + 1

                            arr(cnt) = ""
                            cnt = cnt + 1

                            If rsdis.Fields("aqty1").Value < 0 Then
                                arr(cnt) = FormatRound(rsdis.Fields("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If

                                Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("aqty1").Value * -1), 2)
                                cnt = cnt + 1
                            Else
                                arr(cnt) = FormatRound(rsdis.Fields("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If

                                Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("aqty1").Value), 2)
                                cnt = cnt + 1

                            End If

                            ' NULL tlaqty1 counts as 0 when seeding the alternate balance.
                            If IsDBNull(rsdis.Fields("tlaqty1").Value) Then
                                Tas1 = 0
                            Else
                                Tas1 = rsdis.Fields("tlaqty1").Value
                            End If

                            rsdis.Fields("aqty1").Value = rsdis.Fields("aqty1").Value * -1
                            If Tmpas = 0 Then
                                Pas1 = Tas1 + rsdis.Fields("aqty1").Value
                                Tmpas = 1
                            Else
                                Tmpas1 = Pas1 + rsdis.Fields("aqty1").Value
                                Pas1 = Tmpas1
                            End If
                            ' Unlike the main balance, Pas1 itself is replaced by its absolute
                            ' value, so a negative balance turns positive before the next row adds
                            ' to it. Example: -10 becomes 10, and a next flipped field of -5 then
                            ' gives 5.
                            If Pas1 < 0 Then
                                Pas1 = Pas1 * -1
                                arr(cnt) = FormatRound(Pas1, 2)
                                cnt = cnt + 1
                            Else
                                arr(cnt) = FormatRound(Pas1, 2)
                                cnt = cnt + 1
                            End If


                            If ReportFilters.Item(7) = "Y" Then
                                ' The alternate price divides the total amount by the alternate
                                ' total, as on source rows.
                                arr(cnt) = FormatRound((Tltamt) / rsdis.Fields("tlaqty1").Value, 2)
                                cnt = cnt + 1
                            End If
                        End If


                        If InventorySettings.SubUnitDecimal = -1 Then

                            ' The sub group repeats the same steps with sqty1, tlsqty1 and Pss1.
                            arr(cnt) = rsdis.Fields("sunit").Value
                            cnt = cnt + 1

                            arr(cnt) = ""
                            cnt = cnt + 1

                            If rsdis.Fields("sqty1").Value < 0 Then
                                arr(cnt) = FormatRound(rsdis.Fields("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If

                                Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("sqty1").Value * -1), 2)
                                cnt = cnt + 1
                            Else
                                arr(cnt) = FormatRound(rsdis.Fields("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                    Throw_Total_Footer(cnt) = 0
                                End If

                                Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("sqty1").Value), 2)
                                cnt = cnt + 1
                            End If

                            ' NULL tlsqty1 counts as 0 when seeding the sub balance.
                            If IsDBNull(rsdis.Fields("tlsqty1").Value) Then
                                Tss1 = 0
                            Else
                                Tss1 = rsdis.Fields("tlsqty1").Value
                            End If
                            rsdis.Fields("sqty1").Value = rsdis.Fields("sqty1").Value * -1
                            If Tmpss = 0 Then
                                Pss1 = Tss1 + rsdis.Fields("sqty1").Value
                                Tmpss = 1
                            Else
                                Tmpss1 = Pss1 + rsdis.Fields("sqty1").Value
                                Pss1 = Tmpss1
                            End If
                            ' Pss1 is also made positive in place, so the sub balance carries its
                            ' absolute value into the next row.
                            If Pss1 < 0 Then
                                Pss1 = Pss1 * -1
                                arr(cnt) = FormatRound(Pss1, 2)
                                cnt = cnt + 1
                            Else
                                arr(cnt) = FormatRound(Pss1, 2)
                                cnt = cnt + 1
                            End If

                            If ReportFilters.Item(7) = "Y" Then
                                arr(cnt) = FormatRound((Tltamt) / rsdis.Fields("tlsqty1").Value, 2)
                                cnt = cnt + 1
                            End If

                        End If


                        ' The row value is the total amount prorated by the signed main balance:
                        ' Tltamt / tlmqty1 * Pls1, e.g. 5000 / 100 * 70 = 3500. The cell is
                        ' appended after whichever groups were written, whatever the values of
                        ' Item(7) and the sub-unit setting, and its footer slot is that cell's
                        ' index.
                        arr(cnt) = FormatRound((Tltamt) / rsdis.Fields("tlmqty1").Value * Pls1, 2)
                        If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                            Throw_Total_Footer(cnt) = 0
                        End If

                        Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl((Tltamt) / rsdis.Fields("tlmqty1").Value * Pls1), 2)
                        cnt = cnt + 1

                    Else

                        ' Single-unit adjustment rows write the unit, a blank Qty cell, the
                        ' absolute adjusted quantity, then the pending balance.
                        arr(cnt) = rsdis.Fields("unit").Value
                        cnt = cnt + 1

                        arr(cnt) = ""
                        cnt = cnt + 1

                        If rsdis.Fields("qty1").Value < 0 Then
                            arr(cnt) = FormatRound(rsdis.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("qty1").Value * -1), 2)
                            cnt = cnt + 1
                        Else
                            arr(cnt) = FormatRound(rsdis.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsdis.Fields("qty1").Value), 2)
                            cnt = cnt + 1
                        End If


                        ' Tls2 seeds the single-unit balance from the filter-wide total, with NULL
                        ' counting as 0.
                        If IsDBNull(rsdis.Fields("tlqty1").Value) Then
                            Tls2 = 0
                        Else
                            Tls2 = rsdis.Fields("tlqty1").Value
                        End If

                        ' As in the grouped branch, the field is flipped in place before being
                        ' added, so the first row gives Tls2 plus the flipped value and each later
                        ' row adds to Tmps1.
                        rsdis.Fields("qty1").Value = rsdis.Fields("qty1").Value * -1
                        If Tmps = 0 Then
                            Tmps1 = Tls2 + rsdis.Fields("qty1").Value
                            Tmps = 1
                        Else
                            Tmps2 = Tmps1 + rsdis.Fields("qty1").Value
                            Tmps1 = Tmps2
                        End If
                        ' Tmps1 is replaced by its absolute value in place, so the next row
                        ' continues from the positive balance.
                        If Tmps1 < 0 Then
                            Tmps1 = Tmps1 * -1
                            arr(cnt) = FormatRound(Tmps1, 2)
                            cnt = cnt + 1
                        Else
                            arr(cnt) = FormatRound(Tmps1, 2)
                            cnt = cnt + 1
                        End If

                        ' Price and Amount are written only when Item(7) is "Y". The amount
                        ' prorates the total amount by the pending balance; e.g. 5000 / 100 * 40 =
                        ' 2000.
                        If ReportFilters.Item(7) = "Y" Then
                            arr(cnt) = FormatRound((Tltamt) / rsdis.Fields("tlqty1").Value, 2)
                            cnt = cnt + 1

                            arr(cnt) = FormatRound((Tltamt) / rsdis.Fields("tlqty1").Value * Tmps1, 2)
                            If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then
                                Throw_Total_Footer(cnt) = 0
                            End If

                            Throw_Total_Footer(cnt) = FormatRound(CDbl(Throw_Total_Footer(cnt)) + CDbl((Tltamt) / rsdis.Fields("tlqty1").Value * Tmps1), 2)
                            cnt = cnt + 1
                        End If

                    End If


                    ' Adjustment rows carry the same semicolon-joined voucher code, series and
                    ' type in Tag as source rows.
                    lstitem = New ListViewItem(arr)
                    lstitem.Tag = rsdis.Fields("vchcode").Value & ";" & rsdis.Fields("series").Value & ";" & rsdis.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lstitem)

                End If

                ' Moves to the next row. An Exit Do on abort skips the remaining rows, but the
                ' closing steps after the loop still run.
                rsdis.MoveNext()
            Loop

            ' The detail view, grid lines and full-row selection are set only after a full load;
            ' the skip path leaves these view settings as they were.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The closing state matches the skip path, and reportAbort is left True, so the next
            ' load needs it cleared before the loop can add rows.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False

            System.Windows.Forms.Application.DoEvents()
        End If

    End Sub


End Class
