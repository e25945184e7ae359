' Fills a ListView with a stock ledger for one item over a date range: one row per voucher line,
' with In, Out and running Balance columns for up to three units, plus optional amount columns.
' The method first seeds the balances from opening stock plus all movement before the start date.
' It then walks the period's voucher lines in date order and adds optional bill, parameter, batch
' and serial detail rows under each one. Column totals build up by column position in the caller's
' Throw_Total_Footer array. AppGlobals.reportAbort is checked between rows and set True on exit,
' so the caller must clear it before each run.
Partial Public Class InvRepModule
    ''' <summary>
    ''' Every argument is ByRef, so the caller sees changes to ReportReload and Throw_Total_Footer.
    ''' ReportFilters is read by position: 0 is the item name; 1 is the material-center mode (ONE,
    ''' GROUP, ALL or SELECTED); 2 is the group name and 3 the center name; 4 and 5 are the from and
    ''' to dates. Flags 7, 8 and 9 switch on the main, alt and sub unit sections, and 10 the amount
    ''' columns. Flag 11 selects the split quantity display and 12 the masterbundle union. Flags 13,
    ''' 14, 15 and 18 add serial, parameter, batch and bill detail rows. All flags are compared with
    ''' the strings "Y" and "N".
    ''' </summary>
    Public Sub loadItemWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' A 1-based count of ledger rows handled so far; only the progress-bar percentage uses it.
        Dim ReportRowCount As Long
        Dim n As Long
        ' Rebuilding is skipped only when the refresh box is ticked and ReportReload is already
        ' True. This method sets ReportReload on every rebuild, so while the box stays ticked the
        ' caller must reset ReportReload to False to force another load. The skip path runs only
        ' the shutdown steps, then falls through to EndUpdate and the flag settings after the End
        ' If.
        If RefreshReport.Checked = True And ReportReload = True Then

            ' These are the same end-of-run flag values the normal path leaves, so a skipped
            ' rebuild and a finished one leave AppGlobals in the same state.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True

            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Marks the report as loaded. The caller holds this ByRef value, so its next call with
            ' the refresh box ticked takes the skip branch above.
            ReportReload = True
            LableHading.Text = "Item Wise Report"
            ' Both items and columns are cleared because the column set depends on the unit and
            ' amount switches, which may differ from the previous run. Leftover columns would
            ' shift every cell, because rows are built by position.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called before any label text is written and before any row adds to the footer
            ' totals. It receives every header and footer label except the heading, plus the
            ' Throw_Total_Footer array that the row code later adds to slot by slot.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' SecondFilterNew limits voucher lines to the series of the chosen branch. It begins
            ' with " and " so it can be appended to any WHERE clause. It stays empty when the
            ' branch is "ALL", or when the branch group is neither "ONE" nor "GROUP", and then no
            ' series restriction applies anywhere below.
            Dim SecondFilterNew As String
            SecondFilterNew = ""
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    ' The second argument of SeriesNameListForQuery is False for a single branch
                    ' and True for a branch group. Its result goes straight inside the IN
                    ' brackets, so it must already be a comma-separated list that the SQL can
                    ' read.
                    SecondFilterNew = SecondFilterNew & " and seriescode in (" & SeriesNameListForQuery(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    SecondFilterNew = SecondFilterNew & " and seriescode in (" & SeriesNameListForQuery(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If
            Dim ssql, ssql2 As String
            Dim rsTemp As New ADODB.Recordset

            ' n holds the code MasterData.MasterName2Code returns for the item name in
            ' ReportFilters(0). Every item query below filters on it: as mastercode1 in tran2 and
            ' masteropnitem, as GridItemCode in masterbundle, as itemcode in the parameter tables
            ' and as MasterCode2 in BatchDetails.
            n = MasterData.MasterName2Code(ReportFilters(0), 6, 0)

            Dim I As Integer
            Dim desc, desc2, desc3 As String
            Dim CostMethod As Integer
            Dim v() As String
            Dim SB As System.Windows.Forms.ListViewItem
            Dim x, Y, Z, VchTypeFilter As String
            Dim OpnMainQty, OpnAltQty, OpnSubQty, OpnTotalQty, TotalMainPType, TotalAltPType, TotalSubPType, TotalMFPType, TotalAFPType, TotalSFPType, TotalTotalPType, TotalMRType, TotalARType, TotalSRType, FinalRate, AvgARate, AvgSRate As Double
            Dim OpnStr, Str1, Str2, Str3, Str4, CloseStr, CloseStr1, CloseStr2, CloseStr3, CloseStr4 As String
            Dim TBal1, TBal2, TBal3, TBalMainQty, TBalAltQty, TBalSubQty, TotalAmt, ClosingValue, TotalRateAmount As Double
            Dim rsMC As ADODB.Recordset
            Dim a As Integer
            Dim PrevVchKey, NewVchKey As String

            I = 0
            desc = ""
            desc2 = ""
            desc3 = ""
            CostMethod = 0
            ' CostMethod starts from the company-wide value in Configuration2 and stays 0 when no
            ' row is found. Only the value 3 changes behaviour: it chooses ItemClosingStock over
            ' MasterData.ItemCostingValue for the opening and closing amounts, and it runs the
            ' running-value block inside the row loop.
            ssql2 = "Select v1 FROM Configuration2 where masterCode = 6 and MasterType = 6"
            rsTemp = QueryExecutor.RunSqlQueryReturn(ssql2, 1)
            If rsTemp.RecordCount > 0 Then
                CostMethod = rsTemp.Fields("v1").Value
            End If
            ' An item whose b23 is -1 overrides the company setting with its own v56. Example:
            ' Configuration2 gives 1 and the item has b23 -1 with v56 3, so CostMethod ends as 3.
            ' With b23 0, CostMethod would stay 1.
            ssql2 = "Select b23,v56 FROM master1 where code = " & n & vbNullString & ""
            rsTemp = QueryExecutor.RunSqlQueryReturn(ssql2, 1)
            If rsTemp.RecordCount > 0 Then
                If rsTemp.Fields("b23").Value = -1 Then
                    CostMethod = rsTemp.Fields("v56").Value
                End If
            End If

            ' Reads the item's three unit codes and its B18 flag. Each pass of the loop resets I,
            ' desc, desc2 and desc3 before filling them, so if the query ever returned several
            ' rows, the last row would decide all four.
            ssql = "select v4 as altunit,v1 as mainunit,v8 as subunit,B18 from master1 where code =" & n & " "
            rsTemp = QueryExecutor.RunSqlQueryReturn(ssql, 1)
            Do While rsTemp.EOF = False
                If AppGlobals.reportAbort Then GoTo eps1
                I = 0
                desc = ""
                desc2 = ""
                desc3 = ""
                If rsTemp.Fields("B18").Value = -1 Then
                    I = 1
                End If

                ' A null unit code leaves that unit's name empty. Its column headers then read
                ' just " (In)", " (Out)" and " (Balance)", and the summary strings show "()".
                If Not IsDBNull(rsTemp.Fields("mainunit").Value) Then
                    desc = MasterData.MasterCode2Name(rsTemp.Fields("mainunit").Value)
                End If
                If Not IsDBNull(rsTemp.Fields("altunit").Value) Then
                    desc2 = MasterData.MasterCode2Name(rsTemp.Fields("altunit").Value)
                End If
                If Not IsDBNull(rsTemp.Fields("subunit").Value) Then
                    desc3 = MasterData.MasterCode2Name(rsTemp.Fields("subunit").Value)
                End If

                rsTemp.MoveNext()
            Loop

            ' The four fixed columns always come first. The row builder relies on this: it writes
            ' date, type, number and particular into v(0) to v(3) and only then starts the unit
            ' sections at v(4).
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 120, HorizontalAlignment.Center)
            MastList.Columns.Add("Particular", 240, HorizontalAlignment.Left)

            ' Each enabled unit adds In, Out and Balance, with Amt. In after In and Amt. Out after
            ' Out when ReportFilters(10) is Y. Example: main and alt enabled with amounts gives 4
            ' + 5 + 5 = 14 columns. The row builder moves its index in exactly this order, so any
            ' change to the headers needs the same change there and in the bill detail rows.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add(desc & " (In)", 120, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add(desc & " (Amt. In)", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(desc & " (Out)", 120, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add(desc & " (Amt. Out)", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(desc & " (Balance)", 120, HorizontalAlignment.Right)
            End If

            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add(desc2 & " (In)", 120, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add(desc2 & " (Amt. In)", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(desc2 & " (Out)", 120, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add(desc2 & " (Amt. Out)", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(desc2 & " (Balance)", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add(desc3 & " (In)", 120, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    ' The sub-unit amount headers put the unit name in brackets before "Amt.",
                    ' while the main and alt headers put it first. This changes only the header
                    ' text, not the column order.
                    MastList.Columns.Add(" (" + desc3 + ") Amt. In", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(desc3 & " (Out)", 120, HorizontalAlignment.Right)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add(" (" + desc3 + ") Amt. Out", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add(desc3 & " (Balance)", 120, HorizontalAlignment.Right)
            End If
            ' Both helpers are called only once the full column set exists and before any row is
            ' added. The view is set to Details so that the columns and grid lines show.
            BlankColITemFromLVD(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            TemplateReportHeaderToScreen("StockLedgerItemWise", MastList)

            ' v gets 26 slots, index 0 to 25. The widest layout needs 19 (4 fixed columns plus 3
            ' sections of 5). The detail rows clear v(0) to v(20), which covers every visible
            ' column. Extra array slots become sub-items that no column displays.
            ReDim v(25)
            ' BeginUpdate stops repainting while rows are added. The matching EndUpdate sits after
            ' the outer End If, so it runs both when the loop finishes and after a jump to eps1.
            MastList.BeginUpdate()

            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            ' The period line uses DateToString2 when the company date type equals
            ' tCompanyDateType. Otherwise it uses a fixed dd-MM-yyyy format, which needs
            ' ReportFilters(4) and (5) to convert with CDate. The data queries below convert them
            ' with CDate in every case.
            If AppGlobals.Comp_CompanyDateType = tCompanyDateType Then
                Lbl_Header3.Text = "From : " & DateToString2(ReportFilters(4)) & " To : " & DateToString2(ReportFilters(5))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            ' The material-center line depends on ReportFilters(1). Any value other than the four
            ' checked here leaves Lbl_Header4 as the earlier reset left it.
            If ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(3)
            End If

            If ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Material Center Group : " & ReportFilters(2)
            End If
            If ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "Material Center : ALL"
            End If

            If ReportFilters(1) = "SELECTED" Then
                Lbl_Header4.Text = "Material Center : Selected"
            End If
            ' x, Y and Z carry the same material-center restriction for three different columns:
            ' mastercode2 in tran2 and masteropnitem, mccode in masterbundle, and mastercode1 in
            ' the parameter detail tables. Each starts with " and " and is spliced into a WHERE
            ' clause. For ALL, x and Y become spaces and Z stays empty, so nothing is restricted.
            ' An unrecognised mode leaves all three empty and behaves the same.
            x = "" : Y = "" : Z = ""
            If ReportFilters(1) = "ONE" Then
                x = " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " "
                Y = " and mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " "
                Z = " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & " "
            ElseIf ReportFilters(1) = "GROUP" Then
                ' MasterGroup1's result is followed directly by -1 inside the IN list, so it must
                ' end with a comma or be empty. Example: a result of "12,15," gives "parentgrp in
                ' (12,15,-1)"; an empty result gives "in (-1)". Only centers with mastertype 11
                ' under those parent groups pass.
                x = " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroup1(ReportFilters(2)) & "-1) ) "
                Y = " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroup1(ReportFilters(2)) & "-1) ) "
                Z = " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & MasterGroup1(ReportFilters(2)) & "-1) ) "
            ElseIf ReportFilters(1) = "ALL" Then
                x = "   "
                Y = "   "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC goes into the IN list as it stands, so it must already
                ' be a comma-separated list of center codes. An empty value would make these
                ' queries fail.
                x = " and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
                Y = " and mccode in (" & AppGlobals.TempSelectedMC & ") "
                Z = " and mastercode1 in (" & AppGlobals.TempSelectedMC & ") "
            End If
            If ReportFilters(17) = "Y" Then

                If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                    VchTypeFilter = " and vchtype not in (12,13,26,27,28,29,30,31,32,9,2,36) "
                ElseIf InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = False Then '6-1-2023
                    VchTypeFilter = " and vchtype not in (12,13,26,27,28,29,30,31,32,39,9,2,36) "
                End If
            Else
                If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                    VchTypeFilter = " and vchtype not in (12,13,26,27,28,29,30,31,32,5,9,2,36) "
                ElseIf InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = False Then '6-1-2023
                    VchTypeFilter = " and vchtype not in (12,13,26,27,28,29,30,31,32,39,5,9,2,36) "
                End If

            End If

            ssql = ""
            ' Opening stock is the sum of every masteropnitem row for the item, limited by x to
            ' the chosen centers. v1, v2 and v3 feed the main, alt and sub balances, and v4 is
            ' kept as the opening amount.
            ssql = ssql & "select sum(v1) as MainOpnStock,sum(v2) as AltOpnStock,sum(v3) as SubOpnStock,sum(v4) as OpnValue from masteropnitem where mastercode1=" & n & " " & x & " "

            rsTemp = QueryExecutor.RunSqlQueryReturn(ssql, 1)
            ' Every accumulator is zeroed here because SQL sums over no rows come back as NULL.
            ' The IsDBNull checks then skip them, which leaves these zeros as the result.
            OpnMainQty = 0 : OpnAltQty = 0 : OpnSubQty = 0 : OpnTotalQty = 0 : TotalMainPType = 0 : TotalAltPType = 0 : TotalSubPType = 0 : TotalMFPType = 0 : TotalAFPType = 0 : TotalSFPType = 0 : TotalTotalPType = 0 : TotalMRType = 0 : TotalARType = 0 : TotalSRType = 0 : FinalRate = 0 : AvgARate = 0 : AvgSRate = 0
            OpnStr = "Opn Bal : " : Str1 = "" : Str2 = "" : Str3 = "" : Str4 = "" : CloseStr = "Closing Bal : " : CloseStr1 = "" : CloseStr2 = "" : CloseStr3 = "" : CloseStr4 = ""
            If rsTemp.RecordCount > 0 Then
                If Not IsDBNull(rsTemp.Fields("MainOpnStock").Value) Then OpnMainQty = rsTemp.Fields("MainOpnStock").Value
                If Not IsDBNull(rsTemp.Fields("AltOpnStock").Value) Then OpnAltQty = rsTemp.Fields("AltOpnStock").Value
                If Not IsDBNull(rsTemp.Fields("SubOpnStock").Value) Then OpnSubQty = rsTemp.Fields("SubOpnStock").Value
                If Not IsDBNull(rsTemp.Fields("OpnValue").Value) Then OpnTotalQty = rsTemp.Fields("OpnValue").Value
            End If
            ' TBal1, TBal2 and TBal3 are the running main, alt and sub balances printed in each
            ' Balance column. TBalMainQty, TBalAltQty and TBalSubQty hold the balance before the
            ' current row for the cost-method-3 block. TotalAmt, ClosingValue and TotalRateAmount
            ' start as the opening amount for the main, alt and sub units.
            TBal1 = OpnMainQty : TBal2 = OpnAltQty : TBal3 = OpnSubQty
            TBalMainQty = OpnMainQty : TBalAltQty = OpnAltQty : TBalSubQty = OpnSubQty
            TotalAmt = OpnTotalQty : ClosingValue = OpnTotalQty : TotalRateAmount = OpnTotalQty
            ssql = ""
            ' Movement before the start date. With ReportFilters(12) set to N, only tran2 lines
            ' count. Otherwise masterbundle quantities are added through UNION ALL and summed
            ' again in the outer query. Tran2 lines need trantype 1, a nonzero v65 and a tran1 row
            ' with ApprovalStatus 0 or a nonzero v40. Masterbundle rows instead need a nonzero
            ' postApprovalStatus.
            If ReportFilters(12) = "N" Then
                ssql = " select sum(v145) as T_Main,sum(v146) as T_Alt,sum(v147) as T_Sub,sum(v19) as T_Total"
                ssql = ssql & ",sum(v66) as MFQty,sum(v69) as AFQty,sum(v72) as SFQty "
                ssql = ssql & " from tran2 where trantype=1 and mastercode1 = " & n
                ssql = ssql & x & "    and dated <  " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                ssql = ssql & "   and v65<>0 and vchcode in (select vchcode from tran1 where ( ApprovalStatus = 0 or v40 <> 0))"
                ssql = ssql & SecondFilterNew
            Else

                ssql = " select sum(T_Main_1) as T_Main,sum(T_Alt_1) as T_Alt,sum(T_Sub_1) as T_Sub,sum(T_Total_1) as T_Total"
                ssql = ssql & ",sum(MFQty_1) as MFQty,sum(AFQty_1) as AFQty,sum(SFQty_1) as SFQty "
                ssql = ssql & " from ( "
                ssql = ssql & " select sum(v145) as T_Main_1,sum(v146) as T_Alt_1,sum(v147) as T_Sub_1,sum(v19) as T_Total_1"
                ssql = ssql & ",sum(v66) as MFQty_1,sum(v69) as AFQty_1,sum(v72) as SFQty_1 "
                ssql = ssql & " from tran2 where trantype=1 and mastercode1 = " & n
                ssql = ssql & x & "    and dated <  " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                ssql = ssql & "   and v65<>0 and vchcode in (select vchcode from tran1 where ( ApprovalStatus = 0 or v40 <> 0))"
                ssql = ssql & SecondFilterNew
                ssql = ssql & " union all "
                ssql = ssql & "select "
                ' The masterbundle part supplies 0 for the three extra quantities, so its seven
                ' columns line up with the tran2 part. Its material-center filter is Y, because
                ' the column there is mccode.
                ssql = ssql & "sum(MainQty) as T_Main,sum(AltQty) as T_Alt,sum(SubQty) as T_Sub,sum(GrdTag_GrdAmount) as T_Total,0,0,0 from masterbundle where " & _
                    "  GridItemCode=" & n & " "
                ssql = ssql & " and dated < " & QueryDateString(CDate(ReportFilters(4)), 0, False) & ""
                ssql = ssql & " " & Y & " and   postApprovalStatus <> 0"
                ssql = ssql & " ) as v  "

            End If

            rsTemp = QueryExecutor.RunSqlQueryReturn(ssql, 1)
            ' With ReportFilters(11) set to Y, MFQty, AFQty and SFQty join the movement; otherwise
            ' they are forced to 0. Example: T_Main 40 and MFQty 5 give TotalMRType 45 with Y, but
            ' 40 with N.
            If rsTemp.RecordCount > 0 Then
                TotalMainPType = 0 : TotalAltPType = 0 : TotalSubPType = 0
                TotalMFPType = 0 : TotalAFPType = 0 : TotalSFPType = 0
                TotalMRType = 0 : TotalARType = 0 : TotalSRType = 0 : TotalTotalPType = 0
                If ReportFilters(11) = "Y" Then
                    If Not IsDBNull(rsTemp.Fields("T_Main").Value) Then TotalMainPType = rsTemp.Fields("T_Main").Value
                    If Not IsDBNull(rsTemp.Fields("T_Alt").Value) Then TotalAltPType = rsTemp.Fields("T_Alt").Value
                    If Not IsDBNull(rsTemp.Fields("T_Sub").Value) Then TotalSubPType = rsTemp.Fields("T_Sub").Value
                    If Not IsDBNull(rsTemp.Fields("MFQty").Value) Then TotalMFPType = rsTemp.Fields("MFQty").Value
                    If Not IsDBNull(rsTemp.Fields("AFQty").Value) Then TotalAFPType = rsTemp.Fields("AFQty").Value
                    If Not IsDBNull(rsTemp.Fields("SFQty").Value) Then TotalSFPType = rsTemp.Fields("SFQty").Value
                Else
                    If Not IsDBNull(rsTemp.Fields("T_Main").Value) Then TotalMainPType = rsTemp.Fields("T_Main").Value
                    If Not IsDBNull(rsTemp.Fields("T_Alt").Value) Then TotalAltPType = rsTemp.Fields("T_Alt").Value
                    If Not IsDBNull(rsTemp.Fields("T_Sub").Value) Then TotalSubPType = rsTemp.Fields("T_Sub").Value
                    TotalMFPType = 0 : TotalAFPType = 0 : TotalSFPType = 0
                End If
                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = rsTemp.Fields("T_Total").Value

                TotalMRType = TotalMainPType + TotalMFPType
                TotalARType = TotalAltPType + TotalAFPType
                TotalSRType = TotalSubPType + TotalSFPType

            End If

            ' The opening balance equals opening stock plus net earlier movement. Example: 100
            ' opening and 45 earlier movement give TBal1 = 145, which the header and the first
            ' ledger row build on.
            TBal1 = TBal1 + TotalMRType
            TBal2 = TBal2 + TotalARType
            TBal3 = TBal3 + TotalSRType
            Dim secondfiltervch As String = ""

            ' The opening amount is rebuilt from the costing functions below. This replaces the
            ' masteropnitem value TotalAmt held until now.
            TotalAmt = 0.0
            ' secondfiltervch limits the material-center master rows (mastertype 11) to the chosen
            ' mode. For ALL it stays empty, so every center is summed. GROUP uses
            ' MaterialCenterGroupCodes here, which is a different helper from the MasterGroup1
            ' used for x, Y and Z.
            If ReportFilters(1) = "ONE" Then
                secondfiltervch = " and code = " & MasterData.MasterName2Code(ReportFilters(3), 11, 0)

            ElseIf ReportFilters(1) = "GROUP" Then
                secondfiltervch = " and  code in (" & MaterialCenterGroupCodes(ReportFilters(2)) & " )"
            ElseIf ReportFilters(1) = "SELECTED" Then
                secondfiltervch = " and  code in (" & AppGlobals.TempSelectedMC & " )"
            End If

            ' Under cost method 3, a single center makes one ItemClosingStock call, and any other
            ' mode sums one call per center. Any other cost method sums
            ' MasterData.ItemCostingValue per center. Every call uses the day before the start
            ' date, so the opening amount is the value at the close of the previous day.
            If CostMethod = 3 Then
                If ReportFilters(1) = "ONE" Then

                    TotalAmt = ItemClosingStock(MasterData.MasterName2Code(ReportFilters(0), 6, 0), DateAdd(DateInterval.Day, -1, CDate(ReportFilters(4))), MasterData.MasterName2Code(ReportFilters(3), 11, 0), -999)
                Else
                    rsMC = QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & secondfiltervch, 1)
                    If rsMC.RecordCount > 0 Then
                        Do While rsMC.EOF = False

                            TotalAmt = TotalAmt + ItemClosingStock(MasterData.MasterName2Code(ReportFilters(0), 6, 0), DateAdd(DateInterval.Day, -1, CDate(ReportFilters(4))), rsMC.Fields("code").Value, -999)
                            rsMC.MoveNext()
                        Loop
                    End If
                End If
            Else
                rsMC = QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & secondfiltervch, 1)
                If rsMC.RecordCount > 0 Then
                    Do While rsMC.EOF = False

                        TotalAmt = TotalAmt + MasterData.ItemCostingValue(MasterData.MasterName2Code(ReportFilters(0), 6, 0), rsMC.Fields("code").Value, DateAdd(DateInterval.Day, -1, CDate(ReportFilters(4))))
                        rsMC.MoveNext()
                    Loop
                End If
            End If


            ' Each enabled part is the balance rounded to its unit's decimals, followed by the
            ' unit name and " ,". Example: main and alt enabled without amounts gives "Opn Bal :
            ' 145(<main unit>) ,12(<alt unit>) ,". The amount part uses the currency decimal
            ' setting.
            If ReportFilters(7) = "Y" Then
                Str1 = RoundToString(CStr(TBal1), InventorySettings.QtyDecimal) & "(" & desc & ") ,"
            End If
            If ReportFilters(8) = "Y" Then
                Str2 = RoundToString(CStr(TBal2), InventorySettings.AltQtyDecimal) & "(" & desc2 & ") ,"
            End If
            If ReportFilters(9) = "Y" Then
                Str3 = RoundToString(CStr(TBal3), InventorySettings.SubUnitDecimal) & "(" & desc3 & ") ,"
            End If
            If ReportFilters(10) = "Y" Then

                Str4 = " Amt : " & FormatNumberStr(TotalAmt, DefaultInfoSettings.CurrencyDecimalPlace) & " /- "
            End If
            If I = 1 Then
                Lbl_Header5.Text = OpnStr & Str1 & Str2 & Str3 & Str4
            End If
            ' The closing footer is first set from the opening balances. A period with no voucher
            ' lines therefore shows closing equal to opening, and each ledger row below overwrites
            ' it.
            If ReportFilters(7) = "Y" Then
                CloseStr1 = "  " & RoundToString(CStr(TBal1), InventorySettings.QtyDecimal) & "(" & desc & ") ,"
            End If
            If ReportFilters(8) = "Y" Then
                CloseStr2 = "  " & RoundToString(CStr(TBal2), InventorySettings.AltQtyDecimal) & "(" & desc2 & ") ,"
            End If
            If ReportFilters(9) = "Y" Then
                CloseStr3 = "  " & RoundToString(CStr(TBal3), InventorySettings.SubUnitDecimal) & "(" & desc3 & ") "
            End If
            If ReportFilters(10) = "Y" Then
                CloseStr4 = " Amt : " & FormatNumberStr(TotalAmt, DefaultInfoSettings.CurrencyDecimalPlace) & " /- "
            End If
            If I = 1 Then
                Lbl_Footer4.Text = CloseStr & CloseStr1 & CloseStr2 & CloseStr3 & CloseStr4
            End If

            ssql = ""
            If ReportFilters(12) = "N" Then
                ' One row per voucher line of the item in the period; grouping by srno keeps
                ' separate lines of the same voucher apart. pName and pName2 are the master1 names
                ' of the voucher's tran1 v1 and v2 codes. mcname is the name of the line's
                ' mastercode2.
                ssql = " select * from ( select  1 as rectype, dated,vchcode,vchno,vchtype,seriescode,mastercode1,mastercode2,srno"
                ssql = ssql & ",(select name from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pName"
                ssql = ssql & ",(select name from master1 where code in (select v2 from tran1 where vchcode=tran2.vchcode)) as pName2"
                ssql = ssql & " ,(select name from master1 where code in (tran2.mastercode2)) as mcname"
                ssql = ssql & ",sum(v145) as T_Main,sum(v146) as T_Alt,sum(v147) as T_Sub,sum(v151) as T_Total,sum(v66) as MFQty,sum(v69) as AFQty,sum(v72) as SFQty from tran2 where trantype=1 and mastercode1=" & n & " "
                ssql = ssql & " and dated >= " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                ssql = ssql & " and dated <= " & QueryDateString(CDate(ReportFilters(5)), 0, False)
                ssql = ssql & SecondFilterNew
                ssql = ssql & " " & x & " and  v65 <> 0  and vchcode in (select vchcode from tran1 where ( ApprovalStatus = 0 or v40 <> 0)) "

                ' Rows sort by date, then by T_Main descending: multiplying by -1 turns the
                ' ascending sort around, so within a day larger inward quantities come before
                ' outward ones. Type and voucher number break the remaining ties.
                ssql = ssql & "  group by rectype,dated,vchcode,vchno,vchtype,seriescode,mastercode1,mastercode2,srno) as vv  order by dated,T_Main * -1 ,VchType,VchNo"
            Else

                ' Union variant: rectype 1 rows come from tran2 and rectype 2 rows from
                ' masterbundle. UNION ALL takes its column names from the first select, so
                ' GridItemCode is read as mastercode1, the mccode subquery as mastercode2 and
                ' vchitemsrno as srno. Both selects must keep the same column count and order.
                ssql = " select * from (select rectype,dated,vchcode,vchno,vchtype,seriescode,mastercode1,mastercode2,srno, pName,mcname"

                ssql = ssql & ",sum(V145) as T_Main,sum(V146) as T_Alt,sum(V147) as T_Sub,sum(V151) as T_Total"
                ssql = ssql & ",sum(v1) as MQty,sum(v5) as AQty,sum(v8) as SQty,sum(v66) as MFQty,sum(v69) as AFQty,sum(v72) as SFQty from ("

                ssql = ssql & " select 1 as rectype,dated,vchcode,vchno,vchtype,seriescode,mastercode1,mastercode2,srno"
                ssql = ssql & ",(select name from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pName"
                ssql = ssql & ",(select name from master1 where code in (select v2 from tran1 where vchcode=tran2.vchcode)) as pName2"
                ssql = ssql & " ,(select name from master1 where code in (tran2.mastercode2)) as mcname"
                ssql = ssql & ",v145,v146,v147,v151,v1,v5,v8,v66,v69,v72 from tran2 where trantype=1 and mastercode1=" & n & ""
                ssql = ssql & "  and dated >= " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                ssql = ssql & " and dated <= " & QueryDateString(CDate(ReportFilters(5)), 0, False)
                ssql = ssql & SecondFilterNew
                ssql = ssql & x & " and  v65 <> 0 "
                ssql = ssql & " and vchcode in (select vchcode from tran1 where ( ApprovalStatus = 0 or v40 <> 0)) "


                ssql = ssql & " union all "


                ' The masterbundle select gets seriescode, the center code and the names through
                ' subqueries on its vchcode. It adds zeros where the tran2 side has v66, v69 and
                ' v72, so MFQty, AFQty and SFQty stay 0 for bundle rows.
                ssql = ssql & "select 2 as rectype,Dated,VchCode,VchNo,VchType" & _
                    ",(select seriescode from tran1 where vchcode=masterbundle.vchcode),GridItemCode,(select mastercode2 from tran2 as t where t.vchcode=masterbundle.vchcode) as mccode,vchitemsrno" & _
                    ",(select name from master1 where code in (select v1 from tran1 where vchcode=masterbundle.vchcode)) as pName" & _
                    ",(select name from master1 where code in (select v2 from tran1 where vchcode=masterbundle.vchcode)) as pName2" & _
                    " ,(select name from master1 where code in(select mastercode2 from tran2 as t where t.vchcode=masterbundle.vchcode)) as mcname" & _
                    ",MainQty,AltQty,SubQty,GrdTag_GrdAmount,MainQty as mq,AltQty as aq,SubQty as sq,0,0,0 from masterbundle where " & _
                    "  GridItemCode=" & n & " "
                ssql = ssql & " and dated >= " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                ssql = ssql & " and dated <= " & QueryDateString(CDate(ReportFilters(5)), 0, False)
                ssql = ssql & " " & SecondFilterNew & ""
                ' A masterbundle voucher is left out when it has any trantype 1 tran2 line with
                ' v65 equal to 0, which matches the v65 <> 0 test on the tran2 side. It must also
                ' have a nonzero PostApprovalStatus.
                ssql = ssql & " " & Y & " and  vchcode not in (select vchcode from tran2 where trantype = 1 and v65 = 0 group by vchcode)" & _
                    " and PostApprovalStatus <> 0 "

                ' In this branch T_Main sorts ascending, the opposite of the tran2-only branch, so
                ' within a day outward lines come before inward ones.
                ssql = ssql & " ) as v   group by rectype,dated,vchcode,vchno,vchtype,seriescode,mastercode1,mastercode2,srno,pName,mcname ) as vv  order by dated,T_Main,VchType,VchNo"
            End If
            rsTemp = QueryExecutor.RunSqlQueryReturn(ssql, 1)


            ReportRowCount = 1

            a = 0
            PrevVchKey = "-999999999"
            NewVchKey = "-999999999"

            ' Main loop: one ledger row per recordset row, with any requested detail rows added
            ' straight below it, in this order: bill, parameter, batch, serial.
            While rsTemp.EOF = False

                ' The abort flag is checked once per ledger row and inside the bill detail loop,
                ' but not in the parameter, batch or serial loops. The jump to eps1 skips the
                ' footer totals but keeps the rows already added.
                If AppGlobals.reportAbort Then GoTo eps1

                ' Percent done from the 1-based row counter. Example: with 4 rows the bar shows
                ' 25, 50, 75 and 100.
                PrgressBar.Value = CInt((ReportRowCount / rsTemp.RecordCount) * 100)
                ReportRowCount = ReportRowCount + 1

                For ClearIdx As Integer = 0 To 24
                    v(0) = ""
                Next

                ' Row quantities are reset, then rounded through RoundToString to each unit's
                ' decimals before any arithmetic. The balances therefore add rounded figures.
                ' Example: with QtyDecimal 2, a T_Main of 3.456 becomes 3.46.
                TotalMainPType = 0 : TotalAltPType = 0 : TotalSubPType = 0
                TotalMFPType = 0 : TotalAFPType = 0 : TotalSFPType = 0
                TotalMRType = 0 : TotalARType = 0 : TotalSRType = 0 : TotalTotalPType = 0
                If ReportFilters(11) = "Y" Then
                    If Not IsDBNull(rsTemp.Fields("T_Main").Value) Then TotalMainPType = RoundToString(rsTemp.Fields("T_Main").Value, InventorySettings.QtyDecimal)
                    If Not IsDBNull(rsTemp.Fields("T_Alt").Value) Then TotalAltPType = RoundToString(rsTemp.Fields("T_Alt").Value, InventorySettings.AltQtyDecimal)
                    If Not IsDBNull(rsTemp.Fields("T_Sub").Value) Then TotalSubPType = RoundToString(rsTemp.Fields("T_Sub").Value, InventorySettings.SubUnitDecimal)
                    If Not IsDBNull(rsTemp.Fields("MFQty").Value) Then TotalMFPType = RoundToString(rsTemp.Fields("MFQty").Value, InventorySettings.QtyDecimal)
                    If Not IsDBNull(rsTemp.Fields("AFQty").Value) Then TotalAFPType = RoundToString(rsTemp.Fields("AFQty").Value, InventorySettings.AltQtyDecimal)
                    If Not IsDBNull(rsTemp.Fields("SFQty").Value) Then TotalSFPType = RoundToString(rsTemp.Fields("SFQty").Value, InventorySettings.SubUnitDecimal)
                Else
                    If Not IsDBNull(rsTemp.Fields("T_Main").Value) Then TotalMainPType = RoundToString(rsTemp.Fields("T_Main").Value, InventorySettings.QtyDecimal)
                    If Not IsDBNull(rsTemp.Fields("T_Alt").Value) Then TotalAltPType = RoundToString(rsTemp.Fields("T_Alt").Value, InventorySettings.AltQtyDecimal)
                    If Not IsDBNull(rsTemp.Fields("T_Sub").Value) Then TotalSubPType = RoundToString(rsTemp.Fields("T_Sub").Value, InventorySettings.SubUnitDecimal)
                    TotalMFPType = 0 : TotalAFPType = 0 : TotalSFPType = 0
                End If

                ' In the split display the extra quantity is taken out of the main figure and
                ' added back for the total, so TotalMRType equals the raw T_Main. Example: T_Main
                ' 50 with MFQty 5 shows as "45 + 5" and moves the balance by 50.
                If ReportFilters(11) = "Y" Then
                    TotalMainPType = TotalMainPType - TotalMFPType
                    TotalAltPType = TotalAltPType - TotalAFPType
                    TotalSubPType = TotalSubPType - TotalSFPType
                End If
                TotalMRType = TotalMainPType + TotalMFPType
                TotalARType = TotalAltPType + TotalAFPType
                TotalSRType = TotalSubPType + TotalSFPType


                ' The row amount is rounded to the currency decimals. The amount cells below read
                ' it again from T_Total.
                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                ' Running balances move by this row's totals: positive totals come in and negative
                ' totals go out. The Balance cells print these values after the update.
                TBal1 = TBal1 + TotalMRType
                TBal2 = TBal2 + TotalARType
                TBal3 = TBal3 + TotalSRType
                '======================================================================
                If CostMethod = 3 Then
                    ' Cost method 3 keeps a running value next to each running balance. An inward
                    ' row (TotalMRType above 0) either adds the row amount or re-prices the whole
                    ' balance at a rate. A zero-quantity row adds the amount, or subtracts it for
                    ' voucher type 10. An outward row values the new balance at the previous
                    ' average rate.
                    If TotalMRType > 0 Then
                        If TBalMainQty < 0 And TotalAmt < 0 Then

                            If rsTemp.Fields("vchtype").Value = 9 Or rsTemp.Fields("vchtype").Value = 3 Then

                                TotalAmt = TotalAmt
                                ' When the earlier balance and value are both negative, voucher
                                ' types 9 and 3 extend the value at the current rate. Example: a
                                ' value of -200 on -20 units with 10 coming in gives (-200 / -20)
                                ' × 10 + -200 = -100.
                                TotalAmt = (TotalAmt / TBalMainQty) * TotalMRType + TotalAmt

                            Else
                                TotalAmt = TotalTotalPType
                                ' Other voucher types re-price the whole new balance at the
                                ' incoming line's rate, rounded to ItemPriceDecimal. Example: an
                                ' amount of 300 for 30 units gives a rate of 10, so a new balance
                                ' of 10 units is valued at 100.
                                TotalAmt = FormatNumberStr(TotalAmt / TotalMRType, InventorySettings.ItemPriceDecimal) * TBal1
                            End If
                        Else
                            If rsTemp.Fields("vchtype").Value = 9 Or rsTemp.Fields("vchtype").Value = 3 Then
                                TotalAmt = TotalAmt
                                TotalAmt = FormatNumberStr(TotalAmt / TBalMainQty, InventorySettings.ItemPriceDecimal) * TBal1
                            Else
                                ' Starting from a zero or negative earlier balance, the new
                                ' balance is valued at the incoming rate; a zero incoming quantity
                                ' is guarded against. When the row brings in more than the new
                                ' balance holds, the combined value is spread over the incoming
                                ' quantity. Otherwise the amount is simply added.
                                If TBalMainQty < 0 Or TBalMainQty = 0 Then
                                    If TotalMRType <> 0 Then
                                        TotalAmt = FormatNumberStr(TotalTotalPType / TotalMRType, InventorySettings.ItemPriceDecimal) * TBal1
                                    End If
                                ElseIf TotalMRType > TBal1 Then
                                    TotalAmt = TotalAmt + TotalTotalPType
                                    TotalAmt = FormatNumberStr(TotalAmt / TotalMRType, InventorySettings.ItemPriceDecimal) * TBal1
                                Else
                                    TotalAmt = TotalAmt + TotalTotalPType
                                End If

                            End If

                        End If
                        ' After an inward row, the earlier-balance tracker catches up with TBal1,
                        ' so the next row's rates compare against this row's result.
                        TBalMainQty = TBal1
                    ElseIf TotalMRType = 0 Then
                        If rsTemp.Fields("vchtype").Value = 10 Then
                            TotalAmt = TotalAmt - TotalTotalPType
                        Else
                            TotalAmt = TotalAmt + TotalTotalPType
                        End If
                    Else
                        If TBalMainQty < 0 And TotalAmt < 0 Then
                            TotalAmt = TotalAmt
                        Else
                            If TBalMainQty <> 0 Then FinalRate = TotalAmt / TBalMainQty
                            TBalMainQty = TBal1
                            ' Outward rows keep the average rate. Example: a value of 500 on 50
                            ' units gives a rate of 10; after 20 go out, TBal1 is 30 and the value
                            ' becomes 300. With a zero earlier balance, the last FinalRate is
                            ' reused.
                            TotalAmt = FinalRate * TBal1
                        End If
                    End If

                    ' Alt and sub values follow a simpler rule. An inward row adds its amount, or
                    ' re-prices at the incoming rate when balance and value are both negative. Any
                    ' other row values the new balance at the earlier average rate, AvgARate or
                    ' AvgSRate.
                    If TotalARType > 0 Then
                        If TBalAltQty < 0 And ClosingValue < 0 Then
                            ClosingValue = FormatNumberStr(TotalTotalPType, DefaultInfoSettings.CurrencyDecimalPlace)

                            ClosingValue = FormatNumberStr(ClosingValue / TotalARType, InventorySettings.ItemPriceDecimal) * TBal2
                        Else
                            ClosingValue = ClosingValue + TotalTotalPType
                        End If
                        TBalAltQty = RoundToString(CStr(TBal2), InventorySettings.AltQtyDecimal)
                    Else
                        If TBalAltQty <> 0 Then AvgARate = ClosingValue / TBalAltQty
                        TBalAltQty = RoundToString(CStr(TBal2), InventorySettings.AltQtyDecimal)
                        ClosingValue = FormatNumberStr(AvgARate, InventorySettings.ItemPriceDecimal) * TBal2
                    End If
                    If TotalSRType > 0 Then
                        If TBalSubQty < 0 And TotalRateAmount < 0 Then
                            TotalRateAmount = FormatNumberStr(TotalTotalPType, DefaultInfoSettings.CurrencyDecimalPlace)
                            TotalRateAmount = FormatNumberStr(TotalRateAmount / TotalSRType, InventorySettings.ItemPriceDecimal) * TBal3
                        Else
                            TotalRateAmount = TotalRateAmount + TotalTotalPType
                        End If
                        TBalSubQty = RoundToString(CStr(TBal3), InventorySettings.SubUnitDecimal)
                    Else
                        If TBalSubQty <> 0 Then
                            AvgSRate = TotalRateAmount / TBalSubQty
                        End If
                        TBalSubQty = RoundToString(CStr(TBal3), InventorySettings.SubUnitDecimal)
                        TotalRateAmount = FormatNumberStr(AvgSRate, InventorySettings.ItemPriceDecimal) * TBal3
                    End If

                    ' A negative balance forces its value negative too, rounded to the currency
                    ' decimals. A value that is already negative is left as it is.
                    If TBal1 < 0 And TotalAmt > 0 Then
                        TotalAmt = FormatNumberStr(TotalAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    If TBal2 < 0 And ClosingValue > 0 Then
                        ClosingValue = FormatNumberStr(ClosingValue * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If TBal3 < 0 And TotalRateAmount > 0 Then
                        TotalRateAmount = FormatNumberStr(TotalRateAmount * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                End If
                '======================================================================

                a = 0
                ' a is the next free slot in v and must move exactly as the column headers were
                ' added.
                If AppGlobals.Comp_CompanyDateType = tCompanyDateType Then
                    v(a) = DateToString2(rsTemp.Fields("dated").Value)
                Else
                    v(a) = Format(rsTemp.Fields("dated").Value, "dd-MM-yyyy")
                End If

                a = a + 1

                v(a) = MasterData.Vchtype2ShortName((rsTemp.Fields("vchtype").Value))
                a = a + 1
                v(a) = Trim(rsTemp.Fields("vchno").Value)
                a = a + 1
                ' Particular column: voucher type 5 shows the material-center name when srno is
                ' 1001 or more, and the party name below that. Types 8, 30, 31 and 6 always show
                ' the material-center name, and every other type shows pName. A null name gives an
                ' empty cell.
                If rsTemp.Fields("vchtype").Value = 5 Then
                    If rsTemp.Fields("srno").Value >= 1001 Then
                        If IsDBNull(rsTemp.Fields("mcname").Value) Then
                            v(3) = ""
                        Else
                            v(3) = rsTemp.Fields("mcname").Value
                        End If
                    Else
                        If IsDBNull(rsTemp.Fields("pName").Value) Then
                            v(3) = ""
                        Else
                            v(3) = rsTemp.Fields("pName").Value
                        End If
                    End If
                ElseIf rsTemp.Fields("vchtype").Value = 8 Or rsTemp.Fields("vchtype").Value = 30 Or rsTemp.Fields("vchtype").Value = 31 Or rsTemp.Fields("vchtype").Value = 6 Then '6 for stock adj
                    If IsDBNull(rsTemp.Fields("mcname").Value) Then
                        v(3) = ""
                    Else
                        v(3) = rsTemp.Fields("mcname").Value
                    End If
                Else
                    If IsDBNull(rsTemp.Fields("pName").Value) Then
                        v(3) = ""
                    Else
                        v(3) = rsTemp.Fields("pName").Value
                    End If
                End If
                ' a is now 4, the first unit column, whichever sections are enabled.
                a = a + 1

                ' Main-unit section. An inward row fills In (and Amt. In) and blanks Out. An
                ' outward or zero row blanks In and writes the negated total into Out, so outward
                ' quantities print as positive. Example: a T_Main of -12 shows 12 under Out, and a
                ' balance of 145 becomes 133.
                If ReportFilters(7) = "Y" Then
                    If TotalMRType > 0 Then
                        ' Voucher type 9 is the exception among inward rows: its quantity goes
                        ' into the Out column with the sign flipped. It prints as a negative Out
                        ' and lowers the Out footer total.
                        If rsTemp.Fields("vchtype").Value = 9 Then
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            Dim totalmmqty As Double = 0
                            If ReportFilters(11) = "Y" Then
                                v(a) = RoundToString(CStr(-1 * TotalMainPType), InventorySettings.QtyDecimal) & " + " & RoundToString(CStr(-1 * TotalMFPType), InventorySettings.QtyDecimal)
                                ' Throw_Total_Footer is indexed by the same column position as v,
                                ' so each total lands under its own column. An empty or blank slot
                                ' is set to 0 before adding.
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalMainPType) + (-1 * TotalMFPType), InventorySettings.QtyDecimal)
                            End If
                            If ReportFilters(11) = "N" Then
                                v(a) = RoundToString(CStr(-1 * TotalMRType), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalMRType), InventorySettings.QtyDecimal)
                            End If

                            a = a + 1
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ' The amount cell is formatted to 2 decimals, and so is the
                                ' running footer total for that column, whatever the currency
                                ' setting is.
                                v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                                a = a + 1
                            End If
                        Else
                            If ReportFilters(11) = "Y" Then
                                v(a) = RoundToString(CStr(TotalMainPType), InventorySettings.QtyDecimal) & " + " & FormatNumberStr(CDbl(TotalMFPType), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + CDbl(TotalMainPType) + CDbl(TotalMFPType), InventorySettings.QtyDecimal)
                            End If
                            If ReportFilters(11) = "N" Then
                                v(a) = RoundToString(CStr(TotalMRType), InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + CDbl(TotalMRType), InventorySettings.QtyDecimal)
                            End If


                            a = a + 1
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                                a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                        End If
                    Else
                        ' Outward and zero-quantity rows leave In and Amt. In blank before the Out
                        ' figures. Each section therefore always fills the same number of slots,
                        ' whichever branch runs.
                        v(a) = "" : a = a + 1
                        If ReportFilters(10) = "Y" Then
                            v(a) = "" : a = a + 1
                        End If
                        If ReportFilters(11) = "Y" Then

                            v(a) = RoundToString(CStr(-1 * TotalMainPType), InventorySettings.QtyDecimal) & " + " & RoundToString(CStr(-1 * TotalMFPType), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalMainPType) + (-1 * TotalMFPType), InventorySettings.QtyDecimal)
                        End If
                        If ReportFilters(11) = "N" Then
                            v(a) = RoundToString(CStr(-1 * TotalMRType), InventorySettings.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalMRType), InventorySettings.QtyDecimal)
                        End If
                        a = a + 1
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                            v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                            a = a + 1
                        End If
                    End If
                    ' The main-unit Balance cell comes last in the section and shows TBal1 after
                    ' this row's movement.
                    v(a) = RoundToString(CStr(TBal1), InventorySettings.QtyDecimal) : a = a + 1
                End If

                ' The alt-unit section mirrors the main one, using TotalARType to pick the In or
                ' Out column and AltQtyDecimal for rounding.
                If ReportFilters(8) = "Y" Then
                    If TotalARType > 0 Then
                        If rsTemp.Fields("vchtype").Value = 9 Then
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                v(a) = RoundToString(CStr(-1 * TotalAltPType), InventorySettings.AltQtyDecimal) & " + " & RoundToString(CStr(-1 * TotalAFPType), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalAltPType) + (-1 * TotalAFPType), InventorySettings.AltQtyDecimal)
                            End If
                            If ReportFilters(11) = "N" Then
                                v(a) = RoundToString(CStr(-1 * TotalARType), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalARType), InventorySettings.AltQtyDecimal)
                            End If
                            a = a + 1
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                                a = a + 1
                            End If
                        Else
                            If ReportFilters(11) = "Y" Then
                                v(a) = RoundToString(CStr(TotalAltPType), InventorySettings.AltQtyDecimal) & " + " & RoundToString(CStr(TotalAFPType), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + CDbl(TotalAltPType) + CDbl(TotalAFPType), InventorySettings.AltQtyDecimal)
                            End If

                            If ReportFilters(11) = "N" Then
                                v(a) = RoundToString(CStr(TotalARType), InventorySettings.AltQtyDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + CDbl(TotalARType), InventorySettings.AltQtyDecimal)
                            End If
                            a = a + 1
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                                a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                        End If
                    Else
                        v(a) = "" : a = a + 1
                        If ReportFilters(10) = "Y" Then
                            v(a) = "" : a = a + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            v(a) = RoundToString(CStr(-1 * TotalAltPType), InventorySettings.AltQtyDecimal) & " + " & RoundToString(CStr(-1 * TotalAFPType), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalAltPType) + (-1 * TotalAFPType), InventorySettings.AltQtyDecimal)
                        End If
                        If ReportFilters(11) = "N" Then
                            v(a) = RoundToString(CStr(-1 * TotalARType), InventorySettings.AltQtyDecimal)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = RoundToString(Throw_Total_Footer(a) + (-1 * TotalARType), InventorySettings.AltQtyDecimal)
                        End If
                        a = a + 1
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                            a = a + 1
                        End If
                    End If
                    ' The alt balance is written with the alt-unit decimal places.
                    v(a) = RoundToString(CStr(TBal2), InventorySettings.AltQtyDecimal) : a = a + 1
                End If

                ' The sub-unit section mirrors the others, using TotalSRType and SubUnitDecimal.
                If ReportFilters(9) = "Y" Then
                    If TotalSRType > 0 Then
                        If rsTemp.Fields("vchtype").Value = 9 Then
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                v(a) = RoundToString(CStr(-1 * TotalSubPType), InventorySettings.SubUnitDecimal) & " + " & RoundToString(CStr(-1 * TotalSFPType), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                ' Unlike the main and alt sections, sub-unit quantity totals are
                                ' added without rounding. The addition relies on the stored string
                                ' converting to a number.
                                Throw_Total_Footer(a) = Throw_Total_Footer(a) + (-1 * TotalSubPType) + (-1 * TotalSFPType)
                            End If
                            If ReportFilters(11) = "N" Then
                                v(a) = RoundToString(CStr(-1 * TotalSRType), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = Throw_Total_Footer(a) + (-1 * TotalSRType)
                            End If
                            a = a + 1
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                                a = a + 1
                            End If
                        Else
                            If ReportFilters(11) = "Y" Then
                                v(a) = RoundToString(CStr(TotalSubPType), InventorySettings.SubUnitDecimal) & " + " & RoundToString(CStr(TotalSFPType), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = Throw_Total_Footer(a) + CDbl(TotalSubPType) + CDbl(TotalSFPType)
                            End If
                            If ReportFilters(11) = "N" Then
                                v(a) = RoundToString(CStr(TotalSRType), InventorySettings.SubUnitDecimal)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = Throw_Total_Footer(a) + CDbl(TotalSRType)
                            End If
                            a = a + 1
                            If ReportFilters(10) = "Y" Then
                                If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                                If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                    Throw_Total_Footer(a) = 0
                                End If
                                Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                                a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                        End If
                    Else
                        v(a) = "" : a = a + 1
                        If ReportFilters(10) = "Y" Then
                            v(a) = "" : a = a + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            v(a) = RoundToString(CStr(-1 * TotalSubPType), InventorySettings.SubUnitDecimal) & " + " & RoundToString(CStr(-1 * TotalSFPType), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = Throw_Total_Footer(a) + (-1 * TotalSubPType) + (-1 * TotalSFPType)
                        End If
                        If ReportFilters(11) = "N" Then
                            v(a) = RoundToString(CStr(-1 * TotalSRType), InventorySettings.SubUnitDecimal)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = Throw_Total_Footer(a) + (-1 * TotalSRType)
                        End If
                        a = a + 1
                        If ReportFilters(10) = "Y" Then
                            If Not IsDBNull(rsTemp.Fields("T_Total").Value) Then TotalTotalPType = FormatNumberStr(rsTemp.Fields("T_Total").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            v(a) = FormatNumberStr(CDbl(TotalTotalPType), 2)
                            If Len(Trim(Throw_Total_Footer(a))) = 0 Then
                                Throw_Total_Footer(a) = 0
                            End If
                            Throw_Total_Footer(a) = FormatNumberStr(CDbl(Throw_Total_Footer(a)) + CDbl(TotalTotalPType), 2)
                            a = a + 1
                        End If

                    End If
                    v(a) = RoundToString(CStr(TBal3), InventorySettings.SubUnitDecimal) : a = a + 1
                End If

                '================================================================================================

                PrevVchKey = NewVchKey
                ' The closing amount is rebuilt for the end date on every row, repeating the
                ' center lookup and the costing calls each time. Its inputs are the same for every
                ' row, so the footer always carries the end-date value.
                TotalAmt = 0.0


                If CostMethod = 3 Then
                    If ReportFilters(1) = "ONE" Then
                        TotalAmt = ItemClosingStock(MasterData.MasterName2Code(ReportFilters(0), 6, 0), ReportFilters(5), MasterData.MasterName2Code(ReportFilters(3), 11, 0), -999)

                    Else
                        rsMC = QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & secondfiltervch, 1)
                        If rsMC.RecordCount > 0 Then
                            Do While rsMC.EOF = False
                                TotalAmt = TotalAmt + ItemClosingStock(MasterData.MasterName2Code(ReportFilters(0), 6, 0), CDate(ReportFilters(5)), rsMC.Fields("code").Value, -999)
                                rsMC.MoveNext()
                            Loop
                        End If
                    End If

                Else
                    rsMC = QueryExecutor.RunSqlQueryReturn("Select code from master1 where mastertype = 11 " & secondfiltervch, 1)
                    If rsMC.RecordCount > 0 Then
                        Do While rsMC.EOF = False
                            TotalAmt = TotalAmt + MasterData.ItemCostingValue(MasterData.MasterName2Code(ReportFilters(0), 6, 0), rsMC.Fields("code").Value, CDate(ReportFilters(5)))
                            rsMC.MoveNext()
                        Loop
                    End If
                End If

                ' The closing footer is rebuilt after each row from the current balances, so after
                ' the last row it shows the final balances. The amount part here uses 2 decimals,
                ' while the opening line uses the currency setting.
                If ReportFilters(7) = "Y" Then
                    CloseStr1 = "  " & RoundToString(CStr(TBal1), InventorySettings.QtyDecimal) & "(" & desc & ") ,"
                End If
                If ReportFilters(8) = "Y" Then
                    CloseStr2 = "  " & RoundToString(CStr(TBal2), InventorySettings.AltQtyDecimal) & "(" & desc2 & ") ,"
                End If
                If ReportFilters(9) = "Y" Then
                    CloseStr3 = "  " & RoundToString(CStr(TBal3), InventorySettings.SubUnitDecimal) & "(" & desc3 & ") "
                End If
                If ReportFilters(10) = "Y" Then
                    CloseStr4 = " Amt " & FormatNumberStr(TotalAmt, 2) & " /- "
                End If
                If ReportFilters(10) = "N" Then
                    CloseStr4 = " "
                End If

                If I = 1 Then
                    Lbl_Footer4.Text = CloseStr & CloseStr1 & CloseStr2 & CloseStr3 & CloseStr4
                End If

                ' The tag packs vchcode, seriescode and vchtype, separated by ";". Bill detail
                ' rows get the same tag; parameter, batch and serial rows get none.
                SB = New System.Windows.Forms.ListViewItem(v)
                SB.Tag = rsTemp.Fields("Vchcode").Value & ";" & rsTemp.Fields("seriescode").Value & ";" & rsTemp.Fields("vchtype").Value

                ' Math.Round uses banker's rounding by default. A balance of -0.5 rounds to 0 and
                ' stays black, while -0.6 rounds to -1 and turns red.
                If Math.Round(TBal1) < 0 Then
                    SB.ForeColor = Color.Red
                Else
                    SB.ForeColor = Color.Black
                End If
                MastList.Items.Add(SB)

                '100905 MQ Vch Detail ...
                If ReportFilters(18) = "Y" Then

                    ' Bill detail rows: one per tran1 row of the voucher. Each shows purcbillno
                    ' and purcbilldate joined by a comma in the Particular column.
                    a = 0
                    ssql = "select  purcbillno,purcbilldate,PurcDesofGoods from tran1 where Vchcode=" & rsTemp.Fields("vchcode").Value & " "
                    Dim rs3 As New ADODB.Recordset
                    rs3 = QueryExecutor.RunSqlQueryReturn(ssql, 1)
                    Do While rs3.EOF = False
                        If AppGlobals.reportAbort Then GoTo eps1

                        a = 0
                        v(a) = "" : a = a + 1
                        v(a) = "" : a = a + 1
                        v(a) = "" : a = a + 1

                        v(a) = rs3.Fields("purcbillno").Value & "," & rs3.Fields("purcbilldate").Value
                        a = a + 1

                        ' The unit cells are blanked in the same order as the headers, so the bill
                        ' row lines up with the ledger columns above it.
                        If ReportFilters(7) = "Y" Then
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                        End If
                        If ReportFilters(9) = "Y" Then
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                            If ReportFilters(10) = "Y" Then
                                v(a) = "" : a = a + 1
                            End If
                            v(a) = "" : a = a + 1
                        End If

                        ' BlankParForOtherColm receives v with the voucher and series codes before
                        ' the row is created.
                        BlankParForOtherColm(MastList, v, CLng(rsTemp.Fields("Vchcode").Value), 1, 1, 1, CLng(rsTemp.Fields("seriescode").Value))
                        SB = New System.Windows.Forms.ListViewItem(v)
                        SB.Tag = rsTemp.Fields("Vchcode").Value & ";" & rsTemp.Fields("seriescode").Value & ";" & rsTemp.Fields("vchtype").Value

                        MastList.Items.Add(SB)
                        rs3.MoveNext()
                    Loop

                End If

                ' Parameter detail rows. The item group's ParameterConfigType picks the
                ' parameterconfig row: 0 uses the row whose itemgrpcode is -1, anything else the
                ' row for the item's parent group. numberofparameter sets how many label-and-value
                ' pairs each line shows.
                If ReportFilters(14) = "Y" Then
                    Dim ParaQry As String
                    Dim rsPara As New ADODB.Recordset
                    Dim numofpara

                    Dim itemgrp As udtMasterItemGrp
                    itemgrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(n))
                    If itemgrp.ParameterConfigType = 0 Then
                        ParaQry = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ParaQry = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & n & ")"
                    End If

                    rsPara = QueryExecutor.RunSqlQueryReturn(ParaQry, 1)
                    Dim paraqryRsetFeilds As String

                    Do While rsPara.EOF = False

                        ' v is cleared up to v(20), which covers the widest 19-column layout, so
                        ' no value from the ledger row shows in the detail rows.
                        v(0) = ""
                        v(1) = ""
                        v(2) = ""
                        v(3) = ""
                        v(4) = ""
                        v(5) = ""
                        v(6) = ""
                        v(7) = ""
                        v(8) = ""
                        v(9) = ""
                        v(10) = ""
                        v(11) = ""
                        v(12) = ""
                        v(13) = ""
                        v(14) = ""
                        v(15) = ""
                        v(16) = ""
                        v(17) = ""
                        v(18) = ""
                        v(19) = ""
                        v(20) = ""
                        numofpara = rsPara.Fields("numberofparameter").Value
                        ' rectype 1 lines read itemparameterdetails and rectype 2 lines read
                        ' VchBundleParameterDetails. Both match voucher, type, line number and
                        ' period, and Z adds the center filter on mastercode1.
                        If rsTemp.Fields("rectype").Value = 1 Then
                            paraqryRsetFeilds = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty" & _
                                           ",(select name from master1 as ms where ms.code in (select v1 from master1 as m where m.code=" & n & ")) as munit" & _
                                           " from itemparameterdetails where itemcode=" & n & " " & Z & ""

                            paraqryRsetFeilds = paraqryRsetFeilds & " and vchcode=" & rsTemp.Fields("Vchcode").Value & " and vchtype=" & rsTemp.Fields("vchtype").Value & " and itemsrno=" & rsTemp.Fields("srno").Value & " "
                            paraqryRsetFeilds = paraqryRsetFeilds & " and dated >= " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                            paraqryRsetFeilds = paraqryRsetFeilds & "  and dated <= " & QueryDateString(CDate(ReportFilters(5)), 0, False)
                            paraqryRsetFeilds = paraqryRsetFeilds & " "
                        Else
                            paraqryRsetFeilds = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty" & _
                                           ",(select name from master1 as ms where ms.code in (select v1 from master1 as m where m.code=" & n & ")) as munit" & _
                                           " from VchBundleParameterDetails where itemcode=" & n & " " & Z & ""

                            paraqryRsetFeilds = paraqryRsetFeilds & " and vchcode=" & rsTemp.Fields("Vchcode").Value & " and vchtype=" & rsTemp.Fields("vchtype").Value & " and ItemSrno=" & rsTemp.Fields("srno").Value & " "
                            paraqryRsetFeilds = paraqryRsetFeilds & " and dated >= " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                            paraqryRsetFeilds = paraqryRsetFeilds & "  and dated <= " & QueryDateString(CDate(ReportFilters(5)), 0, False)
                            paraqryRsetFeilds = paraqryRsetFeilds & " "
                        End If
                        Dim rs5 As New ADODB.Recordset
                        rs5 = QueryExecutor.RunSqlQueryReturn(paraqryRsetFeilds, 1)

                        ' The green heading is added only when the line has at least one parameter
                        ' row.
                        If rs5.RecordCount > 0 Then
                            v(0) = ""
                            v(1) = ""
                            v(2) = ""
                            v(3) = "***** Parameter wise details *****"

                            SB = New System.Windows.Forms.ListViewItem(v)
                            SB.ForeColor = Color.Green
                            MastList.Items.Add(SB)

                            Do While rs5.EOF = False
                                v(0) = ""
                                v(1) = ""
                                v(2) = ""
                                v(3) = ""
                                v(4) = ""
                                v(5) = ""
                                v(6) = ""
                                v(7) = ""
                                v(8) = ""
                                v(9) = ""
                                v(10) = ""
                                v(11) = ""
                                v(12) = ""
                                v(13) = ""
                                v(14) = ""
                                v(15) = ""
                                v(16) = ""
                                v(17) = ""
                                v(18) = ""
                                v(19) = ""
                                v(20) = ""
                                v(0) = ""
                                v(1) = ""
                                v(2) = ""
                                ' Each line reads "P1(label) : value , ... , Qty : q(unit)", with
                                ' the quantity at 2 decimals. Negative quantities print without
                                ' their sign. A numberofparameter outside 1 to 12 leaves the cell
                                ' empty.
                                If rs5.Fields("mainqty").Value >= 0 Then
                                    If numofpara = 1 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 2 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 3 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 4 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 5 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 6 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 7 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 8 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 9 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 10 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & " , P10(" & rsPara.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para10").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 11 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & " , P10(" & rsPara.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para10").Value) & " , P11(" & rsPara.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para11").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 12 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & " , P10(" & rsPara.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para10").Value) & " ,P11(" & rsPara.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para11").Value) & " , P12(" & rsPara.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para12").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value, 2) & "(" & rs5.Fields("munit").Value & ")"

                                    End If

                                Else
                                    If numofpara = 1 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 2 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 3 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 4 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 5 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 6 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 7 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 8 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 9 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 10 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & " , P10(" & rsPara.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para10").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 11 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & " , P10(" & rsPara.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para10").Value) & " , P11(" & rsPara.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para11").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    ElseIf numofpara = 12 Then
                                        v(3) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para5").Value) & " , P6(" & rsPara.Fields("p6").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para6").Value) & " , P7(" & rsPara.Fields("p7").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para7").Value) & " , P8(" & rsPara.Fields("p8").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para8").Value) & " , P9(" & rsPara.Fields("p9").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para9").Value) & " , P10(" & rsPara.Fields("p10").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para10").Value) & " ,P11(" & rsPara.Fields("p11").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para11").Value) & " , P12(" & rsPara.Fields("p12").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs5.Fields("para12").Value) & "  , Qty : " & FormatNumberStr(rs5.Fields("mainqty").Value * -1, 2) & "(" & rs5.Fields("munit").Value & ")"
                                    End If

                                End If

                                SB = New System.Windows.Forms.ListViewItem(v)
                                SB.ForeColor = Color.Chocolate
                                MastList.Items.Add(SB)
                                rs5.MoveNext()
                            Loop
                        End If
                        rsPara.MoveNext()
                    Loop
                End If
                '============100905 Batch Details ============================
                If ReportFilters(15) = "Y" Then
                    Dim batchqry As String = ""
                    Dim batchrstemp As New ADODB.Recordset

                    v(0) = ""
                    v(1) = ""
                    v(2) = ""
                    v(3) = "***** Batch No. wise details *****"
                    v(4) = ""
                    v(5) = ""
                    v(6) = ""
                    v(7) = ""
                    v(8) = ""
                    v(9) = ""
                    v(10) = ""
                    v(11) = ""
                    v(12) = ""
                    v(13) = ""
                    v(14) = ""
                    v(15) = ""
                    v(16) = ""
                    v(17) = ""
                    v(18) = ""
                    v(19) = ""
                    v(20) = ""
                    SB = New System.Windows.Forms.ListViewItem(v)
                    SB.ForeColor = System.Drawing.Color.Blue
                    MastList.Items.Add(SB)

                    batchqry = "select BatchNo,MainQty,MainPrice from BatchDetails where MasterCode2 = " & n & " and Vchcode = " & rsTemp.Fields("Vchcode").Value
                    batchrstemp = QueryExecutor.RunSqlQueryReturn(batchqry, 1)

                    If batchrstemp.RecordCount > 0 Then
                        Dim BatchCnt As Integer = 0

                        v(0) = ""
                        v(1) = ""
                        v(2) = ""
                        ' All batches are joined into one red row. Example: batch A with 10 and
                        ' batch B with 5 give "A : 10,B : 5", each quantity rounded to 2 places.
                        Do While batchrstemp.EOF = False
                            If BatchCnt = 0 Then
                                v(3) = batchrstemp.Fields("BatchNo").Value & " : " & RoundToString(CStr(batchrstemp.Fields("MainQty").Value), 2)
                            Else
                                v(3) = v(3) & "," & batchrstemp.Fields("BatchNo").Value & " : " & RoundToString(CStr(batchrstemp.Fields("MainQty").Value), 2)
                            End If
                            BatchCnt = BatchCnt + 1
                            batchrstemp.MoveNext()
                        Loop
                        v(4) = ""
                        v(5) = ""
                        v(6) = ""
                        v(7) = ""
                        v(8) = ""
                        v(9) = ""
                        v(10) = ""
                        v(11) = ""
                        v(12) = ""
                        v(13) = ""
                        v(14) = ""
                        v(15) = ""
                        v(16) = ""
                        v(17) = ""
                        v(18) = ""
                        v(19) = ""
                        v(20) = ""
                        SB = New System.Windows.Forms.ListViewItem(v)
                        SB.ForeColor = System.Drawing.Color.Red
                        MastList.Items.Add(SB)
                    End If

                End If

                '=============================================================
                If ReportFilters(13) = "Y" Then
                    ' Serial rows match on voucher, type, gridsn equal to the line's srno, and the
                    ' period. A green heading is added only when serials exist, then one row per
                    ' trimmed serialNo.
                    Dim rs1 As New ADODB.Recordset, ssql1 As String


                    ssql1 = " select * from itemserialnumer where   vchcode=" & rsTemp.Fields("Vchcode").Value & " and vchtype=" & rsTemp.Fields("vchtype").Value & " and gridsn=" & rsTemp.Fields("srno").Value & " "
                    ssql1 = ssql1 & " and  dated >= " & QueryDateString(CDate(ReportFilters(4)), 0, False)
                    ssql1 = ssql1 & "  and dated <= " & QueryDateString(CDate(ReportFilters(5)), 0, False)
                    ssql1 = ssql1 & " "
                    rs1 = QueryExecutor.RunSqlQueryReturn(ssql1, 1)
                    If rs1.RecordCount > 0 Then

                        v(0) = ""
                        v(1) = ""
                        v(2) = ""
                        v(3) = "***** Serial No. Wise Details *****"

                        v(4) = ""
                        v(5) = ""
                        v(6) = ""
                        v(7) = ""
                        v(8) = ""
                        v(9) = ""
                        v(10) = ""
                        v(11) = ""
                        v(12) = ""
                        v(13) = ""
                        v(14) = ""
                        v(15) = ""
                        v(16) = ""
                        v(17) = ""
                        v(18) = ""
                        v(19) = ""
                        v(20) = ""
                        SB = New System.Windows.Forms.ListViewItem(v)
                        SB.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(SB)

                        Do While rs1.EOF = False
                            v(0) = ""
                            v(1) = ""
                            v(2) = ""
                            v(3) = ""
                            v(4) = ""
                            v(5) = ""
                            v(6) = ""
                            v(7) = ""
                            v(8) = ""
                            v(9) = ""
                            v(10) = ""
                            v(11) = ""
                            v(12) = ""
                            v(13) = ""
                            v(14) = ""
                            v(15) = ""
                            v(16) = ""
                            v(17) = ""
                            v(18) = ""
                            v(19) = ""
                            v(20) = ""
                            v(0) = ""
                            v(1) = ""
                            v(2) = ""
                            v(3) = Trim(rs1.Fields("serialNo").Value)
                            SB = New System.Windows.Forms.ListViewItem(v)
                            SB.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(SB)
                            rs1.MoveNext()
                        Loop

                    End If
                End If
                '===========================================================================================
                rsTemp.MoveNext()

            End While
            ' Footer totals are taken from the finished list. The result replaces the caller's
            ' Throw_Total_Footer array, since the parameter is ByRef.
            Throw_Total_Footer = ThrowTotalOnFooterItemFromLVD(MastList, Throw_Total_Footer)

' Abort target: a jump from inside the build lands here, skipping the footer totals, then falls
' through to EndUpdate and the exit steps.
eps1:
        End If

        ' Runs on every path, ending the repaint pause.
        MastList.EndUpdate()

        ' Both flags are left True after every call, so the next run must reset
        ' AppGlobals.reportAbort, or it stops at its first abort check.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        ' Hides the progress bar, then lets pending UI messages run so the finished list and
        ' labels paint.
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
