' Builds a purchase-order statement in a ListView: one row per order line (method 1) for the
' chosen voucher, item, party, MC, bin, date range and optional parameters, each followed by its
' adjustment rows (method 2) that share the order's refcode. The method first sets the columns and
' header labels, then assembles and runs the order query. For each order row it runs a second
' query for that order's adjustments and keeps a pending balance that each adjustment reduces.
' Column totals build up in Throw_Total_Footer, indexed by column position, and the amount total
' is made net through the last amount shown. Every path ends at ExitProgram, which fixes the list
' view layout and resets the global report flags.
Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports System.Math

Partial Public Class MixReport2

    Public Sub loadPurcOrderParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ExitProgram
        End If

        ReportReload = True

        Dim amnt As Double = 0
        Dim Qnty As Double = 0

        LableHading.Text = "Purchase Order Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call ClearAllFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call ClearAllFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim sCode As String = ""
        Dim paracode As Integer
        Dim itemparagrpcode As Long
        Dim itemparaMast As MasterConfig.udtMasterItemGrp
        ' The item named in ReportFilters(1) (master type 6) is resolved to a code and then to its
        ' parameter group, and that group's settings are loaded. Only ParameterConfigType is read
        ' later, to choose how the parameter filter names become codes.
        itemparaMast = AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 6)))
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)
        ' ReportFilters(8) selects the unit. "All" gives three Ord/Adj/Pen column triples (Main,
        ' Alt, Sub), which fill indexes 4 to 12. Any other value gives a single triple at indexes
        ' 4 to 6. The optional Amount column and Remarks follow the last triple.
        If ReportFilters(8) = "All" Then
            MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub. Pen. Qty", 100, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(9) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
        ' ReportFilters(10) to (14) hold the five parameter filters. Each one is shown here
        ' through MasterParameterCode2Name and is also used later to build the SQL filter.
        Lbl_Header2.Text = "Unit : " & ReportFilters(8) & ", " & "Para1:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(10)) & ", " & "Para2:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(11)) & ", " & "Para3:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", " & "Para4:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", " & "Para5:" & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(14)) & ""
        Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
        ' The company date type picks the date format used in the headers and again in every row,
        ' so the header and the rows always match.
        If AppGlobals.Comp_CompanyDateType = CustomDateType Then
            Lbl_Header5.Text = "Date From : " + FormatCustomDate(ReportFilters(5)) + " To : " + FormatCustomDate(ReportFilters(6))
        Else
            Lbl_Header5.Text = "Date From : " + Format(CType(ReportFilters(5), DateTime), "dd-MM-yyyy") + " To : " + Format(CType(ReportFilters(6), DateTime), "dd-MM-yyyy")
        End If
        If AppGlobals.InventorySettings.EnableBin Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3)
        Else
            Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
        End If

        ' At most 15 columns are used (4 fixed, 9 quantities, Amount and Remarks, at indexes 0 to
        ' 14), so resetting slots 0 to 15 before each row clears every column a row can fill.
        Dim mylist(40) As String
        Dim lastgroup As Long = -1
        Dim lastitem As Long = -1
        Dim lastqty1 As Long = -1

        Dim AndCondn1 As String = " and ip.dated>=" & rsm(CType(ReportFilters(5), DateTime), 0, False) & "  and ip.dated<=" & rsm(CType(ReportFilters(6), DateTime), 0, False) & "" & ""
        ' The order query reads vchitemref rows with method=1 and groups them. The party name
        ' comes from master1 (mastertype 2), and the column it reads is named by ReportFilters(7).
        ' The series comes from tran1 through the row's vchcode.
        Dim Sql As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
        ' Only "All", "Main", "Alternate" and "Sub" add quantity sums. "All" yields
        ' tmqty1/taqty1/tsqty1, and each of the others yields a single tqty1. The row loop reads
        ' whichever names match the same ReportFilters(8) test.
        If ReportFilters(8) = "All" Then
            Sql = Sql & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
        ElseIf ReportFilters(8) = "Main" Then
            Sql = Sql & "sum(Mainqty) as tqty1"
        ElseIf ReportFilters(8) = "Alternate" Then
            Sql = Sql & "sum(AltQty) as tqty1"
        ElseIf ReportFilters(8) = "Sub" Then
            Sql = Sql & "sum(SubQty) as tqty1"
        End If
        Sql = Sql & ",sum(amount) as amt"
        ' The filter keys on rectype (ReportFilters(15)), the voucher code (ReportFilters(4)), the
        ' inclusive date range (5) to (6), and codes resolved from names: item (1, type 6), party
        ' (0, type 2), MC (2, type 11) and bin (3, type 130).
        Sql = Sql & "  from vchitemref where rectype=" & ReportFilters(15) & " and method=1 and vchcode=" & ReportFilters(4) & " and dated>=" + rsm(CType(ReportFilters(5), DateTime), 0, False) + "  and dated<=" + rsm(CType(ReportFilters(6), DateTime), 0, False) + " and itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 6) & " and partycode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2) & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 11) & " and bincode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(3), 130) & ""
        ' Each non-empty parameter filter adds an equality on its paraN column. If the name
        ' resolves to a nonzero code, the stored value matched is the text '@#@#@#' followed by
        ' the code, so code 17 gives para1 = '@#@#@#17'. If it resolves to 0, the typed text
        ' itself is compared.
        If itemparaMast.ParameterConfigType = MasterConfig.udtParameterConfigType.Paramaterwise Then
            If ReportFilters(10) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(10), 1)
                If paracode = 0 Then
                    sCode = sCode & " and para1 = '" & ReportFilters(10) & "'"
                Else
                    sCode = sCode & " and para1 = '@#@#@#" & paracode & "'"
                End If
            End If
            If ReportFilters(11) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(11), 2)
                If paracode = 0 Then
                    sCode = sCode & " and para2 = '" & ReportFilters(11) & "'"
                Else
                    sCode = sCode & " and para2 = '@#@#@#" & paracode & "'"
                End If
            End If
            If ReportFilters(12) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(12), 3)
                If paracode = 0 Then
                    sCode = sCode & " and para3 = '" & ReportFilters(12) & "'"
                Else
                    sCode = sCode & " and para3 = '@#@#@#" & paracode & "'"
                End If
            End If
            If ReportFilters(13) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(13), 4)
                If paracode = 0 Then
                    sCode = sCode & " and para4 = '" & ReportFilters(13) & "'"
                Else
                    sCode = sCode & " and para4 = '@#@#@#" & paracode & "'"
                End If
            End If

            If ReportFilters(14) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(14), 5)
                If paracode = 0 Then
                    sCode = sCode & " and para5 = '" & ReportFilters(14) & "'"
                Else
                    sCode = sCode & " and para5 = '@#@#@#" & paracode & "'"
                End If
            End If
        Else
            ' In the other configuration the lookup is scoped to the item's parameter group. The
            ' group code goes in as the fourth argument, and the third optional argument is
            ' skipped.
            itemparagrpcode = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 6))
            If ReportFilters(10) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(10), 1, , itemparagrpcode)
                If paracode = 0 Then
                    sCode = sCode & " and para1 = '" & ReportFilters(10) & "'"
                Else
                    sCode = sCode & " and para1 = '@#@#@#" & paracode & "'"
                End If
            End If
            If ReportFilters(11) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(11), 2, , itemparagrpcode)
                If paracode = 0 Then
                    sCode = sCode & " and para2 = '" & ReportFilters(11) & "'"
                Else
                    sCode = sCode & " and para2 = '@#@#@#" & paracode & "'"
                End If
            End If
            If ReportFilters(12) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(12), 3, , itemparagrpcode)
                If paracode = 0 Then
                    sCode = sCode & " and para3 = '" & ReportFilters(12) & "'"
                Else
                    sCode = sCode & " and para3 = '@#@#@#" & paracode & "'"
                End If
            End If
            If ReportFilters(13) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(13), 4, , itemparagrpcode)
                If paracode = 0 Then
                    sCode = sCode & " and para4 = '" & ReportFilters(13) & "'"
                Else
                    sCode = sCode & " and para4 = '@#@#@#" & paracode & "'"
                End If
            End If

            If ReportFilters(14) <> "" Then
                paracode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(14), 5, , itemparagrpcode)
                If paracode = 0 Then
                    sCode = sCode & " and para5 = '" & ReportFilters(14) & "'"
                Else
                    sCode = sCode & " and para5 = '@#@#@#" & paracode & "'"
                End If
            End If
        End If
        ' Grouping includes para1 to para5. The same item on one voucher with different parameter
        ' values therefore gives separate order rows, each with its own set of adjustments.
        Sql = Sql & sCode & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,para1,para2,para3,para4,para5,partycode order by dated,vchcode,vchno,refcode"

        Dim rsMain As New ADODB.Recordset
        rsMain = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql, 1)
        Dim DevCount As Integer
        DevCount = 1
        Dim orderqty As Double = 0
        Dim adjqty As Double = 0
        Dim penqty As Double = 0
        Dim rate As Double = 0
        Dim rate1 As Double = 0
        Dim LastRowAmt As Double
        Dim tmQty As Double = 0
        Dim taQty As Double = 0
        Dim tsQty As Double = 0
        Dim tpQty As Double = 0
        While (rsMain.EOF = False)
            ' The abort flag is checked only once per order row. The adjustment loop for the
            ' current order always runs to completion.
            If AppGlobals.reportAbort Then Exit While
            ' DevCount starts at 1 and is incremented after use, so with 4 records the bar shows
            ' 25, 50, 75 and then 100.
            PrgressBar.Value = (DevCount / rsMain.RecordCount) * 100
            DevCount = DevCount + 1

            mylist(0) = ""
            mylist(1) = ""
            mylist(2) = ""
            mylist(3) = ""
            mylist(4) = ""
            mylist(5) = ""
            mylist(6) = ""
            mylist(7) = ""
            mylist(8) = ""
            mylist(9) = ""
            mylist(10) = ""
            mylist(11) = ""
            mylist(12) = ""
            mylist(13) = ""
            mylist(14) = ""
            mylist(15) = ""
            ' y is the column cursor. Each value is written at mylist(y), and its total goes to
            ' the same Throw_Total_Footer(y), which keeps row cells and footer totals aligned by
            ' column.
            Dim y As Integer = 0
            ' Qnty and tmQty/taQty/tsQty are reset here and then loaded with the order quantities.
            ' The adjustment loop subtracts from them, so each order starts its pending balance
            ' fresh.
            Qnty = 0
            tmQty = 0
            taQty = 0
            tsQty = 0
            rate = 0
            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                mylist(y) = FormatCustomDate(CDate(rsMain.Fields("dated").Value))
            Else
                mylist(y) = Format((rsMain.Fields("dated").Value), "dd-MM-yyyy")
            End If
            y = y + 1
            mylist(y) = Trim(rsMain.Fields("refno").Value)
            y = y + 1
            mylist(y) = rsMain.Fields("pname").Value
            y = y + 1
            mylist(y) = Trim(rsMain.Fields("vchno").Value) & "/" & AppGlobals.MasterData.Vchtype2ShortName(rsMain.Fields("vchtype").Value)
            y = y + 1
            ' An order row fills only the Ord columns and leaves Adj and Pen blank. Only ordered
            ' quantities from this row go into the footer totals.
            If ReportFilters(8) = "All" Then
                mylist(y) = Val2((rsMain.Fields("tmqty1").Value), 2)
                ' A blank footer slot is set to 0 first so the CDbl conversion on the next line
                ' has a number to work with.
                If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain.Fields("tmqty1").Value), 2)
                y = y + 1
                mylist(y) = ""
                y = y + 1
                mylist(y) = ""
                y = y + 1
                mylist(y) = Val2((rsMain.Fields("taqty1").Value), 2)
                If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain.Fields("taqty1").Value), 2)
                y = y + 1
                mylist(y) = ""
                y = y + 1
                mylist(y) = ""
                y = y + 1
                mylist(y) = Val2((rsMain.Fields("tsqty1").Value), 2)
                If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain.Fields("tsqty1").Value), 2)
                y = y + 1
                mylist(y) = ""
                y = y + 1
                mylist(y) = ""
                y = y + 1
                amnt = rsMain.Fields("amt").Value
                tmQty = rsMain.Fields("tmqty1").Value
                taQty = rsMain.Fields("taqty1").Value
                tsQty = rsMain.Fields("tsqty1").Value
                ' The rate is the amount per main unit, even in "All" mode. When the quantity is
                ' 0, rate stays 0, and every adjustment row of this order then shows an amount of
                ' 0.
                If tmQty <> 0 Then rate = amnt / tmQty

            Else
                mylist(y) = Val2((rsMain.Fields("tqty1").Value), 2)
                If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain.Fields("tqty1").Value), 2)
                y = y + 1
                mylist(y) = ""
                y = y + 1
                mylist(y) = ""
                y = y + 1
                amnt = rsMain.Fields("amt").Value
                Qnty = rsMain.Fields("tqty1").Value
                If Qnty <> 0 Then rate = amnt / Qnty
            End If
            ' LastRowAmt keeps the amount last added to the footer for this order. Each adjustment
            ' row replaces it, so the amount total always holds the latest pending value of each
            ' order.
            LastRowAmt = Math.Abs(amnt)
            ' The amount is always shown and totalled as a positive figure, so an order amount of
            ' -500 appears as 500.
            If ReportFilters(9) = "Y" Then
                If amnt < 0 Then
                    mylist(y) = Val2(amnt * -1, 2)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                    Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + (amnt * -1), 2)
                Else
                    mylist(y) = Val2(amnt, 2)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                    Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + (amnt), 2)
                End If

                y = y + 1
            End If
            mylist(y) = ""
            y = y + 1
            Dim item As New ListViewItem(mylist)
            item.Tag = rsMain.Fields("vchcode").Value & ";" & rsMain.Fields("series").Value & ";" & rsMain.Fields("vchtype").Value & ";"

            MastList.Items.Add(item)

            ' The adjustment query negates each sum with *-1, so quantities stored as negative
            ' show as positive adjusted amounts.
            Dim Sql1 As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            If ReportFilters(8) = "All" Then
                Sql1 = Sql1 & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                Sql1 = Sql1 & "sum(Mainqty)*-1 as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                Sql1 = Sql1 & "sum(AltQty)*-1 as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                Sql1 = Sql1 & "sum(SubQty)*-1 as tqty1"
            End If
            ' Adjustments are matched only on rectype, method=2, the order row's refcode and the
            ' same date range. Item, party, MC, bin and parameter filters are not applied here.
            Sql1 = Sql1 & "  from vchitemref where rectype=" & ReportFilters(15) & " and method=2 and refcode=" & rsMain.Fields("refcode").Value & " and dated>=" + rsm(CType(ReportFilters(5), DateTime), 0, False) + "  and dated<=" + rsm(CType(ReportFilters(6), DateTime), 0, False) & ""
            Sql1 = Sql1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"

            Dim rsMain1 As New ADODB.Recordset
            rsMain1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sql1, 1)
            ' Each adjustment row leaves the Ord column blank, shows the adjusted quantity in Adj,
            ' and shows the pending balance after this adjustment in Pen.
            While (rsMain1.EOF = False)
                mylist(0) = ""
                mylist(1) = ""
                mylist(2) = ""
                mylist(3) = ""
                mylist(4) = ""
                mylist(5) = ""
                mylist(6) = ""
                mylist(7) = ""
                mylist(8) = ""
                mylist(9) = ""
                mylist(10) = ""
                mylist(11) = ""
                mylist(12) = ""
                mylist(13) = ""
                mylist(14) = ""
                mylist(15) = ""
                y = 0
                If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                    mylist(y) = FormatCustomDate(CDate(rsMain1.Fields("dated").Value))
                Else
                    mylist(y) = Format((rsMain1.Fields("dated").Value), "dd-MM-yyyy")
                End If
                y = y + 1
                mylist(y) = Trim(rsMain1.Fields("refno").Value)
                y = y + 1
                mylist(y) = rsMain1.Fields("pname").Value
                y = y + 1
                mylist(y) = Trim(rsMain1.Fields("vchno").Value) & "/" & AppGlobals.MasterData.Vchtype2ShortName(rsMain1.Fields("vchtype").Value)
                y = y + 1
                If ReportFilters(8) = "All" Then
                    mylist(y) = ""
                    y = y + 1
                    mylist(y) = Val2((rsMain1.Fields("tmqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                    Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain1.Fields("tmqty1").Value), 2)
                    y = y + 1
                    ' The pending balance accumulates across this order's adjustments. For
                    ' example, order 10, then adjustments of 4 and 3, show Pen 6 and then 3.
                    tmQty = tmQty - rsMain1.Fields("tmqty1").Value
                    mylist(y) = Val2(tmQty, 2)
                    y = y + 1
                    mylist(y) = ""
                    y = y + 1
                    mylist(y) = Val2((rsMain1.Fields("taqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                    Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain1.Fields("taqty1").Value), 2)
                    y = y + 1
                    taQty = taQty - rsMain1.Fields("taqty1").Value
                    mylist(y) = Val2(taQty, 2)
                    y = y + 1
                    mylist(y) = ""
                    y = y + 1
                    mylist(y) = Val2((rsMain1.Fields("tsqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                    Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain1.Fields("tsqty1").Value), 2)
                    y = y + 1
                    tsQty = tsQty - rsMain1.Fields("tsqty1").Value
                    mylist(y) = Val2(tsQty, 2)
                    y = y + 1
                    ' The pending value is the order rate times the remaining main quantity. With
                    ' amount 500 on 10 units, rate is 50, and after an adjustment of 4 the value
                    ' is 50 × 6 = 300.
                    rate1 = rate * tmQty
                Else
                    mylist(y) = ""
                    y = y + 1
                    mylist(y) = Val2((rsMain1.Fields("tqty1").Value), 2)
                    If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                    Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + CDbl(rsMain1.Fields("tqty1").Value), 2)
                    y = y + 1
                    Qnty = Qnty - rsMain1.Fields("tqty1").Value
                    mylist(y) = Val2(Qnty, 2)
                    y = y + 1
                    rate1 = rate * Qnty
                End If
                If ReportFilters(9) = "Y" Then
                    If rate1 < 0 Then
                        mylist(y) = Val2(rate1 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                        ' Only the change is added to the footer. Continuing the example, the
                        ' order row added 500, and this row adds 300 − 500 = −200, so this order
                        ' now contributes 300 to the total.
                        Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + (rate1 * -1) - LastRowAmt, 2)
                        LastRowAmt = rate1 * -1
                    Else
                        mylist(y) = Val2(rate1, 2)
                        If Len(Trim(Throw_Total_Footer(y))) = 0 Then Throw_Total_Footer(y) = 0
                        Throw_Total_Footer(y) = Val2(CDbl(Throw_Total_Footer(y)) + (rate1) - LastRowAmt, 2)
                        LastRowAmt = rate1
                    End If

                    y = y + 1
                End If
                mylist(y) = ""
                y = y + 1
                Dim item1 As New ListViewItem(mylist)
                item1.Tag = rsMain1.Fields("vchcode").Value & ";" & rsMain1.Fields("series").Value & ";" & rsMain1.Fields("vchtype").Value & ";"
                MastList.Items.Add(item1)
                rsMain1.MoveNext()
            End While

            rsMain.MoveNext()
        End While
' Both the early-exit path and normal completion reach this label. The list view settings, the
' auditp call and the flag and progress-bar reset therefore run on every path.
ExitProgram:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        auditp("PurcOrderParadet", MastList)
        ' Both global flags are left True after any run, including one that completed normally.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
