' Fills a ListView with a quotation pending report for one item: each order row (method 1) from
' vchitemref is followed by the adjustment rows (method 2) that share its refcode. Each adjustment
' row shows a running pending quantity and, optionally, a pending amount. The ReportFilters
' positions drive everything: 0 party, 1 item, 2 MC, 3 bin, 4 vchcode, 5 and 6 the date range, 7
' the party-name column expression, 8 the unit, 9 the amount flag, 10 to 14 the parameters, and 15
' the rectype. Column totals accumulate, as formatted strings, into Throw_Total_Footer at the same
' index as each cell.
Imports ADODB
Imports System.Math
Imports System.Data.SQLite

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportReload acts as a toggle with RefreshReport: when both are set, the call only stops the
    ''' run and hides the progress bar. Otherwise it sets the flag and rebuilds the whole list.
    ''' </summary>
    Public Sub loadSalesQuotationParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim TmpStr As String
        Dim OrdGrpCod As Long
        Dim ParaGrpCod As Long
        Dim ParaStr As String
        Dim ParaQty1 As Double
        Dim WfromDate As String
        Dim ParaCmd As String
        Dim MainAdjSum As Double
        Dim MainAdjRate As Double
        Dim MainOrderSum As Double
        Dim AltAdjSum As Double
        Dim AltOrderSum As Double
        Dim SubOrderSum As Double
        Dim SubAdjSum As Double
        Dim TransAmount As Double
        Dim AmtRate As Double
        Dim AdjAmtSum As Double
        Dim p As Integer

        Dim mastset As Recordset
        Dim mastset2 As Recordset
        Dim FOData() As String
        Dim ItemOG As Long
        Dim ParaOG As Long
        Dim ParaConfig As MasterConfig.udtMasterItemGrp

        ' Both the checkbox and the reload flag must be true to skip the build. Any other
        ' combination falls through to a full reload.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the flag here means the next call with RefreshReport checked takes the abort
            ' branch instead of rebuilding.
            ReportReload = True
            'Start Report Code
            TransAmount = 0
            AdjAmtSum = 0
            LableHading.Text = "Pending Sale Quotation Statements - Adjustment Details"

            'Clear ListList Header, items
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call Headingfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Headingfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ParaStr = "" ' Initialise Empty Parameter Buffer

            ' The item named in ReportFilters(1) is turned into its code, and then into its
            ' parameter group. That group's configuration later decides how parameter filters are
            ' looked up.
            ParaConfig = MasterConfiguration.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(1), 6, 0)))

            'Column Headers
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)
            ' The column order here must match the order in which FOData is filled below. "All"
            ' gives 9 quantity columns (ordered, adjusted and pending for Main, Alt and Sub). Any
            ' other unit gives 3.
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

            ' The optional Amount column sits between the quantities and Remarks. When it is
            ' shown, Remarks moves one index to the right.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            'Load Filters
            Lbl_Header2.Text = "Unit : " & ReportFilters(8) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ""
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ' For the AD date type, the filter dates are shown through AD2BS. Otherwise they are
            ' parsed with CDate and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                Lbl_Header5.Text = "From : " & AD2BS(ReportFilters(5)) & " To : " & AD2BS(ReportFilters(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            End If

            ' Only indices 0 to 15 are cleared per row. In "All" mode with amounts, the widest row
            ' writes indices 0 to 14.
            ReDim FOData(40)
            OrdGrpCod = -1
            ItemOG = -1
            ParaOG = -1

            WfromDate = " and ip.dated>=" & DateToSqlString(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & ""

            ' ReportFilters(7) is pasted in as the column selected from master1, so its value must
            ' be a valid column expression. series comes from tran1 by vchcode and ends up in each
            ' row's Tag.
            ParaCmd = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"

            ' The aliases chosen here decide which fields the loops read: tmqty1, taqty1 and
            ' tsqty1 for "All", tqty1 for a single unit. A unit value outside these four adds no
            ' quantity column at all.
            If ReportFilters(8) = "All" Then
                ParaCmd = ParaCmd & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                ParaCmd = ParaCmd & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                ParaCmd = ParaCmd & "sum(AltQty) as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                ParaCmd = ParaCmd & "sum(SubQty) as tqty1"
            End If

            ParaCmd = ParaCmd & ",sum(amount) as amt"

            ' Only order rows (method=1) are read. Party, item, MC and bin names are each turned
            ' into codes by MasterName2Code with a type number (2, 6, 11 and 130).
            ParaCmd = ParaCmd & "  from vchitemref where rectype=" & ReportFilters(15) & " and method=1 and vchcode=" & ReportFilters(4) & " and dated>=" & DateToSqlString(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & ""

            ' In Bottom_up mode, parameter names are looked up with group -1. Otherwise they are
            ' looked up within the item's parameter group. Empty filters add no condition.
            If ParaConfig.ParameterConfigType = MasterConfig.ParameterConfig_Type.Bottom_up Then

                If ReportFilters(10) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    ' A lookup result of 0 means the name was not found as a code, so the raw text
                    ' is compared. Otherwise the code, prefixed with the fixed marker, is
                    ' compared.
                    If p = 0 Then
                        ParaStr = ParaStr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ParaStr = ParaStr & " and para1 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        ParaStr = ParaStr & " and para2 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        ParaStr = ParaStr & " and para3 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        ParaStr = ParaStr & " and para4 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        ParaStr = ParaStr & " and para5 = " & "'@#@#@#" & p & "'"
                    End If
                End If

            Else

                ' This uses the same item-to-group lookup as ParaConfig. It scopes each parameter
                ' name to that group.
                ParaGrpCod = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(1), 6, 0))
                If ReportFilters(10) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, ParaGrpCod)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ParaStr = ParaStr & " and para1 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, ParaGrpCod)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        ParaStr = ParaStr & " and para2 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, ParaGrpCod)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        ParaStr = ParaStr & " and para3 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, ParaGrpCod)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        ParaStr = ParaStr & " and para4 = " & "'@#@#@#" & p & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    p = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, ParaGrpCod)
                    If p = 0 Then
                        ParaStr = ParaStr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        ParaStr = ParaStr & " and para5 = " & "'@#@#@#" & p & "'"
                    End If
                End If


            End If
            ParaCmd = ParaCmd & ParaStr
            ' Grouping includes para1 to para5. The same reference with different parameter values
            ' therefore comes out as separate order rows, each with its own adjustment list.
            ParaCmd = ParaCmd & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,para1,para2,para3,para4,para5,partycode order by dated,vchcode,vchno,refcode"

            mastset = New ADODB.Recordset
            mastset = QueryExecutor.RunSqlQueryReturn(ParaCmd, 1)
            ' The progress bar shows rows processed out of RecordCount. With 4 order rows, it
            ' reads 25, 50, 75 and then 100.
            ProgressCount = 1
            ParaQty1 = 0
            MainOrderSum = 0
            AltOrderSum = 0
            SubOrderSum = 0
            AmtRate = 0
            MainAdjSum = 0
            AltAdjSum = 0
            SubAdjSum = 0
            MainAdjRate = 0
            ' The abort flag is checked once per order row, so a stop takes effect before the next
            ' reference is drawn.
            Do While mastset.EOF = 0
                If AppGlobals.reportAbort Then Exit Do
                PrgressBar.Value = (ProgressCount / mastset.RecordCount) * 100
                ProgressCount = ProgressCount + 1

                'Clear Array
                FOData(0) = ""
                FOData(1) = ""
                FOData(2) = ""
                FOData(3) = ""
                FOData(4) = ""
                FOData(5) = ""
                FOData(6) = ""
                FOData(7) = ""
                FOData(8) = ""
                FOData(9) = ""
                FOData(10) = ""
                FOData(11) = ""
                FOData(12) = ""
                FOData(13) = ""
                FOData(14) = ""
                FOData(15) = ""

                ' The pending balances restart from zero for each order. They are then set from
                ' this order row's quantities.
                p = 0
                ParaQty1 = 0
                MainOrderSum = 0
                AltOrderSum = 0
                SubOrderSum = 0
                AmtRate = 0
                'Trandate, RefNo, Document No, Name, Unit Type/Ord to new order heading

                'option type = Party ( Ref ) , Vch Type = code of document no type


                'Date
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                    FOData(p) = CStr(AD2BS(mastset!dated.Value))
                Else
                    FOData(p) = Format(mastset!dated.Value, "dd-MM-yyyy")
                End If
                p = p + 1

                'RefNo
                FOData(p) = Trim(mastset!refno.Value)
                p = p + 1

                'Party Name
                FOData(p) = mastset!pname.Value
                p = p + 1

                'Document No./vch type
                FOData(p) = Trim(mastset!vchno.Value) & "/" & MasterData.Vchtype2ShortName(mastset!vchtype.Value)
                p = p + 1

                'Main Qty
                If ReportFilters(8) = "All" Then
                    FOData(p) = cFrmt(mastset!tmqty1.Value, 2)

                    ' An empty footer cell is seeded with 0 before adding. The sum is stored back
                    ' as a cFrmt string and converted again on the next addition.
                    If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                        Throw_Total_Footer(p) = 0
                    End If
                    Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset!tmqty1.Value), 2)

                    p = p + 1

                    FOData(p) = ""
                    p = p + 1
                    FOData(p) = ""
                    p = p + 1

                    FOData(p) = cFrmt(mastset!taqty1.Value, 2)
                    If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                        Throw_Total_Footer(p) = 0
                    End If
                    Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset!taqty1.Value), 2)
                    p = p + 1

                    FOData(p) = ""
                    p = p + 1
                    FOData(p) = ""
                    p = p + 1

                    FOData(p) = cFrmt(mastset!tsqty1.Value, 2)
                    If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                        Throw_Total_Footer(p) = 0
                    End If
                    Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset!tsqty1.Value), 2)
                    p = p + 1

                    FOData(p) = ""
                    p = p + 1
                    FOData(p) = ""
                    p = p + 1

                    ' The rate uses only the main quantity, even in "All" mode. For example, an
                    ' amount of 5000 on 100 main units gives a rate of 50. A zero quantity gives a
                    ' rate of 0, which avoids division by zero.
                    TransAmount = mastset!amt.Value
                    MainOrderSum = mastset!tmqty1.Value
                    AltOrderSum = mastset!taqty1.Value
                    SubOrderSum = mastset!tsqty1.Value
                    If MainOrderSum <> 0 Then AmtRate = TransAmount / MainOrderSum Else AmtRate = 0
                Else

                    ' Single-unit layout: index 4 holds the ordered quantity, and indices 5 and 6
                    ' (adjusted and pending) stay blank, leaving p at 7.
                    FOData(p) = cFrmt(mastset!tqty1.Value, 2)


                    If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                        Throw_Total_Footer(p) = 0
                    End If
                    Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset!tqty1.Value), 2)
                    p = p + 1

                    FOData(p) = ""
                    p = p + 1
                    FOData(p) = ""
                    p = p + 1
                    TransAmount = mastset!amt.Value
                    ParaQty1 = mastset!tqty1.Value
                    ' ParaQty1 starts as the ordered quantity and is reduced by each adjustment
                    ' below. For example, 40 units and an amount of 2000 give a rate of 50.
                    If ParaQty1 <> 0 Then AmtRate = TransAmount / ParaQty1 Else AmtRate = 0
                End If

                ' Negative amounts are shown, and added to the footer, as their absolute value. So
                ' both -300 and 300 display and total as 300.
                If ReportFilters(9) = "Y" Then
                    If TransAmount < 0 Then
                        FOData(p) = cFrmt(TransAmount * -1, 2)

                        If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                            Throw_Total_Footer(p) = 0
                        End If
                        Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + (TransAmount * -1), 2)
                        p = p + 1
                    Else
                        FOData(p) = cFrmt(TransAmount, 2)

                        If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                            Throw_Total_Footer(p) = 0
                        End If
                        Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + TransAmount, 2)
                        p = p + 1
                    End If

                End If
                ' Remarks is always blank and always the last cell written.
                FOData(p) = ""
                p = p + 1

                Dim mastlist2 As New ListViewItem(FOData)
                ' The Tag holds vchcode, series and vchtype, each followed by a semicolon.
                mastlist2.Tag = mastset!vchcode.Value & ";" & mastset!series.Value & ";" & mastset!vchtype.Value & ";"

                MastList.Items.Add(mastlist2)
                'Adjusted Qty
                TmpStr = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"

                If ReportFilters(8) = "All" Then
                    TmpStr = TmpStr & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    TmpStr = TmpStr & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    TmpStr = TmpStr & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    TmpStr = TmpStr & "sum(SubQty)*-1 as tqty1"
                End If

                ' Adjustments are linked only by refcode, rectype and the date range. The party,
                ' item, MC, bin and parameter filters of the order query are not applied here.
                TmpStr = TmpStr & "  from vchitemref where rectype=" & ReportFilters(15) & " and method=2 and refcode=" & mastset!refcode.Value & ""
                TmpStr = TmpStr & "  and dated>=" & DateToSqlString(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & DateToSqlString(CDate(ReportFilters(6)), 0, False) & ""
                TmpStr = TmpStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
                mastset2 = New ADODB.Recordset
                mastset2 = QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
                ' This inner loop neither checks the abort flag nor moves the progress bar. A long
                ' adjustment list runs to completion.
                Do While mastset2.EOF = 0

                    'Clear Array
                    FOData(0) = ""
                    FOData(1) = ""
                    FOData(2) = ""
                    FOData(3) = ""
                    FOData(4) = ""
                    FOData(5) = ""
                    FOData(6) = ""
                    FOData(7) = ""
                    FOData(8) = ""
                    FOData(9) = ""
                    FOData(10) = ""
                    FOData(11) = ""
                    FOData(12) = ""
                    FOData(13) = ""
                    FOData(14) = ""
                    FOData(15) = ""

                    p = 0
                    'Trandate, RefNo, Document No, Name, Unit Type/Adj to new order heading
                    'option type = Party ( Ref ) , Vch Type = code of document no type
                    'Date
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        FOData(p) = CStr(AD2BS(mastset2!dated.Value))
                    Else
                        FOData(p) = Format(mastset2!dated.Value, "dd-MM-yyyy")
                    End If
                    p = p + 1

                    'RefNo
                    FOData(p) = Trim(mastset2!refno.Value)
                    p = p + 1

                    'Party Name
                    FOData(p) = mastset2!pname.Value
                    p = p + 1

                    'Document No./vch type

                    FOData(p) = Trim(mastset2!vchno.Value) & "/" & MasterData.Vchtype2ShortName(mastset2!vchtype.Value)
                    p = p + 1

                    'Adjusted Qty
                    If ReportFilters(8) = "All" Then
                        FOData(p) = ""
                        p = p + 1
                        FOData(p) = cFrmt(mastset2!tmqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                            Throw_Total_Footer(p) = 0
                        End If
                        Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset2!tmqty1.Value), 2)
                        p = p + 1
                        ' This is the running pending balance. With an order of 100, adjustments
                        ' of 30 and then 20 show 70 and then 50.
                        MainOrderSum = MainOrderSum - mastset2!tmqty1.Value
                        FOData(p) = cFrmt(MainOrderSum, 2)
                        p = p + 1

                        FOData(p) = ""
                        p = p + 1
                        FOData(p) = cFrmt(mastset2!taqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                            Throw_Total_Footer(p) = 0
                        End If
                        Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset2!taqty1.Value), 2)
                        p = p + 1
                        AltOrderSum = AltOrderSum - mastset2!taqty1.Value
                        FOData(p) = cFrmt(AltOrderSum, 2)
                        p = p + 1

                        FOData(p) = ""
                        p = p + 1
                        FOData(p) = cFrmt(mastset2!tsqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                            Throw_Total_Footer(p) = 0
                        End If
                        Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset2!tsqty1.Value), 2)
                        p = p + 1
                        SubOrderSum = SubOrderSum - mastset2!tsqty1.Value
                        FOData(p) = cFrmt(SubOrderSum, 2)
                        p = p + 1
                        ' The amount shown is the pending value: the rate times the remaining main
                        ' quantity. At a rate of 50 with 70 pending, this gives 3500.
                        MainAdjRate = AmtRate * MainOrderSum
                    Else
                        FOData(p) = ""
                        p = p + 1
                        FOData(p) = cFrmt(mastset2!tqty1.Value, 2)
                        If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                            Throw_Total_Footer(p) = 0
                        End If
                        Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + CDbl(mastset2!tqty1.Value), 2)
                        p = p + 1
                        ' For example, 40 ordered less an adjustment of 15 leaves 25. At a rate of
                        ' 50, the amount cell becomes 1250.
                        ParaQty1 = ParaQty1 - mastset2!tqty1.Value
                        FOData(p) = cFrmt(ParaQty1, 2)
                        p = p + 1
                        MainAdjRate = AmtRate * ParaQty1
                    End If

                    ' The pending amount is added to the same footer column as the order row
                    ' amounts, with negative values taken as their absolute value.
                    If ReportFilters(9) = "Y" Then
                        If MainAdjRate < 0 Then
                            FOData(p) = cFrmt(MainAdjRate * -1, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + (MainAdjRate * -1), 2)
                            p = p + 1
                        Else
                            FOData(p) = cFrmt(MainAdjRate, 2)
                            If Len(Trim(Throw_Total_Footer(p))) = 0 Then
                                Throw_Total_Footer(p) = 0
                            End If
                            Throw_Total_Footer(p) = cFrmt(Throw_Total_Footer(p) + MainAdjRate, 2)
                            p = p + 1
                        End If
                    End If
                    FOData(p) = ""
                    p = p + 1
                    ' Each adjustment row carries its own voucher Tag, not the order's.
                    Dim mastlist4 As New ListViewItem(FOData)
                    mastlist4.Tag = mastset2!vchcode.Value & ";" & mastset2!series.Value & ";" & mastset2!vchtype.Value & ";"
                    MastList.Items.Add(mastlist4)
                    mastset2.MoveNext()
                Loop
                ' Each adjustment recordset is closed before moving to the next order row, so only
                ' one is open at a time.
                mastset2.Close()
                mastset.MoveNext()
            Loop
            mastset.Close()

        End If

        ' These settings and the saved layout apply on both branches, including after an aborted
        ' run.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        LoadListViewLayout("SalesQuotationParadet", MastList)
        ' The abort flag is left set after every call.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
