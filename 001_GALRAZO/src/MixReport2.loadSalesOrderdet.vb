' Builds a pending sale order statement in a ListView. Each order line is read from vchitemref
' with method 1, and the method 2 adjustment rows that share its refcode are listed directly
' beneath it. ReportFilters supplies every selection by position: party, item, MC and bin names,
' voucher code, date range, party-name column, unit mode, amount flag and rectype. The unit mode
' decides both the column layout and which quantity sums the queries return. The inner loop works
' out running pending quantities and amounts from the order row's values, while Throw_Total_Footer
' collects column totals at the same indexes as the ListView columns. ReportReload together with
' RefreshReport decides whether a call rebuilds the list, and AppGlobals.reportAbort both stops
' the outer loop and is raised again when the method ends.
Imports System.Data.SqlClient


Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Partial Public Class MixReport2


    ''' <summary>
    ''' The controls and the footer array are passed ByRef and rewritten in place. ReportReload is
    ''' set to True whenever the list is rebuilt, so the caller must clear it to force another
    ''' rebuild while RefreshReport is checked.
    ''' </summary>
    Public Sub loadSalesOrderdet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When refresh is checked and a load has already been done, the existing rows are kept and
        ' only the abort and progress state is reset, as it is at the end of a full load.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else
            ' Records that a load has been done, so a following call with RefreshReport checked
            ' takes the branch above.
            ReportReload = True
            Dim Amnt As Double = 0
            Dim LastRowAmt As Double
            Dim Qty As Double = 0

            Dim x, y As System.DateTime
            LableHading.Text = "Pending Sale Order Statements - Adjustment Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer totals array go to HideHeaderFooter
            ' before the columns and label texts are rebuilt below.
            HideHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            HideHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Type", 100, HorizontalAlignment.Center)
            ' Column order fixes the item indexes used later. With "All", indexes 0-3 are text,
            ' 4-6 are main ordered, adjusted and pending, 7-9 are alternate, 10-12 are sub, 13 is
            ' amount when shown, and remarks comes last. Otherwise 4-6 are ordered, adjusted and
            ' pending, 7 is amount when shown, and remarks comes last.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Ord. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Pen. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Ord. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Pen. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Ord. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            ' Filter 9 equal to "Y" adds the Amount column, which moves Remarks one index to the
            ' right.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            Lbl_Header2.Text = "Unit : " & ReportFilters(8)

            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ' Dates use the company's alternate calendar when that date type is configured, and
            ' dd-MM-yyyy otherwise. The row dates below follow the same rule.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header5.Text = "Date From : " & ToAltDateString(CDate(ReportFilters(5))) & " To : " & ToAltDateString(CDate(ReportFilters(6)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            ' The bin name appears in the header only when bins are enabled, but the order query
            ' filters on bincode either way.
            If AppConfig.EnableBin Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            End If

            ' Row buffer reused for every row. Only indexes 0-15 are cleared each time, which
            ' covers the widest layout: "All" with amount ends with remarks at index 14.
            Dim item(40) As String
            Dim lvit As ListViewItem
            Dim i As Integer
            Dim TempQuery As String
            If AppConfig.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                TempQuery = " vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                TempQuery = " vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            Dim PcCode As Long = -1
            Dim ItCode As Long = -1
            Dim sVchCodes As String
            Dim Bkey As Long
            Dim IStr As String
            Dim rs As ADODB.Recordset

            sVchCodes = " and ip.dated>=" & GetSqlValue(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & GetSqlValue(CDate(ReportFilters(6)), 0, False) & ""
            Bkey = -1
            ' The party name column is chosen by filter 7 and spliced into a correlated subquery
            ' on master1. The series code comes from tran1 for the same voucher.
            IStr = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' "All" returns tmqty1, taqty1 and tsqty1, while Main, Alternate or Sub returns a
            ' single tqty1. The row code reads the same names under the same test.
            If ReportFilters(8) = "All" Then
                IStr = IStr & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                IStr = IStr & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                IStr = IStr & "sum(AltQty) as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                IStr = IStr & "sum(SubQty) as tqty1"
            End If
            IStr = IStr & ",sum(amount) as amt"
            ' Order lines are method 1 rows of the selected voucher code and rectype, within the
            ' date range and matching the item, party, MC and bin codes looked up from their
            ' names. Grouping by refcode and the voucher fields gives one summed row per order
            ' reference within a voucher.
            IStr = IStr & "  from vchitemref where  rectype=" & ReportFilters(10) & " and method=1 and vchcode=" & ReportFilters(4) & " and dated>=" & GetSqlValue(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & GetSqlValue(CDate(ReportFilters(6)), 0, False) & " and itemcode=" & MasterData.MasterName2Code(CStr(ReportFilters(1)), 6, 0) & " and partycode=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & " and mccode=" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & " and bincode=" & MasterData.MasterName2Code(CStr(ReportFilters(3)), 130, 0) & ""
            IStr = IStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"

            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(IStr, 1)
            Dim rno As Integer
            rno = 1
            Dim TotQty As Double = 0, mQty As Double = 0, aQty As Double = 0, sQty As Double = 0, AvgRat As Double = 0, TotQty2 As Double = 0, aQty2 As Double = 0, sQty2 As Double = 0, TotgQty As Double = 0
            ' Each pass adds one order row and then its adjustment rows. Testing reportAbort here
            ' lets the loop stop before the next order.
            While rs.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' Progress is the share of order rows handled so far. rno starts at 1, so with 4
                ' orders the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (rno / rs.RecordCount) * 100
                rno = rno + 1
                item(0) = ""
                item(1) = ""
                item(2) = ""
                item(3) = ""
                item(4) = ""
                item(5) = ""
                item(6) = ""
                item(7) = ""
                item(8) = ""
                item(9) = ""
                item(10) = ""
                item(11) = ""
                item(12) = ""
                item(13) = ""
                item(14) = ""
                item(15) = ""
                i = 0
                ' Running balances restart for each order and carry from this order row into its
                ' adjustment rows.
                TotQty = 0
                mQty = 0
                aQty = 0
                sQty = 0
                AvgRat = 0
                If AppGlobals.Comp_CompanyDateType = AltDateType Then
                    item(i) = ToAltDateString(CDate(rs.Fields("dated").Value))
                Else
                    item(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If

                i = i + 1
                item(i) = Trim(rs.Fields("refno").Value)
                i = i + 1
                item(i) = rs.Fields("pname").Value
                i = i + 1
                ' The voucher number is joined to the short name of its voucher type.
                item(i) = Trim(rs.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(CLng(rs.Fields("vchtype").Value))
                i = i + 1
                ' Order rows fill only the ordered columns and leave adjusted and pending blank.
                ' Each ordered value is also added to the footer entry at the same column index,
                ' and a blank entry is first set to 0.
                If ReportFilters(8) = "All" Then
                    item(i) = NumFormat(CDbl(rs.Fields("tmqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("tmqty1").Value), 2)
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    item(i) = NumFormat(CDbl(rs.Fields("taqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("taqty1").Value), 2)
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    item(i) = NumFormat(CDbl(rs.Fields("tsqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("tsqty1").Value), 2)
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    Amnt = rs.Fields("amt").Value
                    mQty = rs.Fields("tmqty1").Value
                    aQty = rs.Fields("taqty1").Value
                    sQty = rs.Fields("tsqty1").Value
                    ' AvgRat is the amount per main unit and is used to value the pending main
                    ' quantity on each adjustment row. For example, an amount of 500 for 10 units
                    ' gives 50.
                    AvgRat = Amnt / mQty
                Else
                    ' Single-unit mode uses columns 4-6 only, with the quantity from tqty1.
                    item(i) = NumFormat(CDbl(rs.Fields("tqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("tqty1").Value), 2)
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    item(i) = ""
                    i = i + 1
                    Amnt = rs.Fields("amt").Value
                    TotQty = rs.Fields("tqty1").Value
                    ' Here the rate is per unit of the chosen unit, so pending amounts follow that
                    ' unit.
                    AvgRat = Amnt / TotQty
                End If
                ' LastRowAmt holds the amount last counted into the amount footer for this order,
                ' so later adjustment rows can replace it rather than add to it.
                LastRowAmt = Math.Abs(Amnt)
                ' The amount is shown and totalled as a positive value whatever the sign of the
                ' summed amount.
                If ReportFilters(9) = "Y" Then
                    If Amnt < 0 Then
                        item(i) = NumFormat(Amnt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + Amnt * -1, 2)
                        i = i + 1
                    Else
                        item(i) = NumFormat(Amnt, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + Amnt, 2)
                        i = i + 1
                    End If
                End If

                item(i) = ""
                i = i + 1
                lvit = New Windows.Forms.ListViewItem(item)
                ' Each row carries its voucher code, series code and voucher type, separated by
                ' semicolons with a trailing semicolon.
                lvit.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"

                MastList.Items.Add(lvit)
                ' Adjustments are method 2 rows with this order's refcode, in the same rectype and
                ' date range. Unlike the order query, this one has no item, party, MC, bin or
                ' voucher-code filter and selects no amount.
                IStr = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                ' The sums are negated in SQL and the loop then subtracts the negated value, so
                ' each pending balance equals the ordered quantity plus the raw adjustment sums.
                ' For example, ordered 10 with a raw sum of -4 gives 4 here and leaves 6 pending.
                If ReportFilters(8) = "All" Then
                    IStr = IStr & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    IStr = IStr & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    IStr = IStr & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    IStr = IStr & "sum(SubQty)*-1 as tqty1"
                End If
                IStr = IStr & "  from vchitemref where    rectype=" & ReportFilters(10) & " and method=2 and refcode=" & rs.Fields("refcode").Value & " and dated>=" & GetSqlValue(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & GetSqlValue(CDate(ReportFilters(6)), 0, False) & ""
                IStr = IStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"

                Dim rsa As New ADODB.Recordset
                rsa = QueryExecutor.RunSqlQueryReturn(IStr, 1)
                ' Rows arrive in date and voucher order, so the pending column reads as a running
                ' balance after each adjustment.
                While rsa.EOF = False
                    item(0) = ""
                    item(1) = ""
                    item(2) = ""
                    item(3) = ""
                    item(4) = ""
                    item(5) = ""
                    item(6) = ""
                    item(7) = ""
                    item(8) = ""
                    item(9) = ""
                    item(10) = ""
                    item(11) = ""
                    item(12) = ""
                    item(13) = ""
                    item(14) = ""
                    item(15) = ""
                    i = 0
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        item(i) = ToAltDateString(CDate(rsa.Fields("dated").Value))
                    Else
                        item(i) = Format(rsa.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    i = i + 1
                    item(i) = Trim(rsa.Fields("refno").Value)
                    i = i + 1
                    item(i) = rsa.Fields("pname").Value
                    i = i + 1
                    item(i) = Trim(rsa.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(CLng(rsa.Fields("vchtype").Value))
                    i = i + 1
                    ' Adjustment rows leave the ordered columns blank and show the adjusted
                    ' quantity and the balance left after it. Only adjusted quantities feed the
                    ' footer; the pending columns get no total.
                    If ReportFilters(8) = "All" Then
                        item(i) = ""
                        i = i + 1
                        item(i) = NumFormat(CDbl(rsa.Fields("tmqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rsa.Fields("tmqty1").Value), 2)
                        i = i + 1
                        mQty = mQty - rsa.Fields("tmqty1").Value
                        item(i) = NumFormat(mQty, 2)
                        i = i + 1
                        item(i) = ""
                        i = i + 1
                        item(i) = NumFormat(CDbl(rsa.Fields("taqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rsa.Fields("taqty1").Value), 2)
                        i = i + 1
                        aQty = aQty - rsa.Fields("taqty1").Value
                        item(i) = NumFormat(aQty, 2)
                        i = i + 1
                        item(i) = ""
                        i = i + 1
                        item(i) = NumFormat(CDbl(rsa.Fields("tsqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rsa.Fields("tsqty1").Value), 2)
                        i = i + 1
                        sQty = sQty - rsa.Fields("tsqty1").Value
                        item(i) = NumFormat(sQty, 2)
                        i = i + 1
                        ' Even in "All" mode the pending amount is valued on the main quantity
                        ' alone. For example, a rate of 50 with 6 main units pending gives 300.
                        TotgQty = (AvgRat * mQty)
                    Else
                        item(i) = ""
                        i = i + 1
                        item(i) = NumFormat(CDbl(rsa.Fields("tqty1").Value), 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + CDbl(rsa.Fields("tqty1").Value), 2)
                        i = i + 1
                        TotQty = TotQty - rsa.Fields("tqty1").Value
                        item(i) = NumFormat(TotQty, 2)
                        i = i + 1
                        TotgQty = (AvgRat * TotQty)
                    End If
                    ' The amount footer moves by the change from the amount last counted for this
                    ' order, so each order contributes only its latest pending value. For example,
                    ' 500 is added on the order row; an adjustment leaving 300 adds 300-500 =
                    ' -200, so the footer holds 300 for that order.
                    If ReportFilters(9) = "Y" Then
                        If TotgQty < 0 Then
                            item(i) = NumFormat(TotgQty * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + TotgQty * -1 - LastRowAmt, 2)
                            LastRowAmt = TotgQty * -1
                            i = i + 1
                        Else
                            item(i) = NumFormat(TotgQty, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = NumFormat(CDbl(Throw_Total_Footer(i)) + TotgQty - LastRowAmt, 2)
                            LastRowAmt = TotgQty
                            i = i + 1
                        End If
                    End If
                    item(i) = ""
                    i = i + 1
                    lvit = New Windows.Forms.ListViewItem(item)
                    lvit.Tag = rsa.Fields("vchcode").Value & ";" & rsa.Fields("series").Value & ";" & rsa.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvit)
                    rsa.MoveNext()
                End While
                ' The adjustment recordset is closed before the outer recordset moves on to the
                ' next order.
                rsa.Close()
                rs.MoveNext()
            End While
            rs.Close()
        End If
        ' Runs after both branches: the list uses details view with grid lines and full-row
        ' selection, and then goes to ShowFilterParameters under the key "SalesOrderdet".
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ShowFilterParameters("SalesOrderdet", MastList)
        ' Both flags end up True and the bar hidden on every exit, whether the list was rebuilt,
        ' stopped early or kept.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
    End Sub
End Class
