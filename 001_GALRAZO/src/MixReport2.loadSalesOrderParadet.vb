' Builds a pending sales-order adjustment listing in a ListView. For each order entry (method=1
' rows of vchitemref), it adds a row and then one row per adjustment (method=2 rows with the same
' refcode), carrying the pending quantity and pending amount down through those rows.
' ReportFilters is read by position: 0 party, 1 item, 2 MC, 3 bin, 4 voucher code, 5 and 6 the
' date range, 7 the master1 column used for the party name, 8 the unit, 9 the amount flag, 10 to
' 14 the parameters, and 15 the refcode. Column totals build up in Throw_Total_Footer, whose
' indices match the list columns. The method reports progress through the progress bar and stops
' early when AppGlobals.reportAbort is set.
Partial Public Class MixReport2


    ''' <summary>
    ''' Every argument is ByRef, so the caller sees the ReportReload flag, the footer array and the
    ''' changes to the controls. The list columns, the row cells and the footer slots all share the
    ''' same column index, so any change to the column layout must be made in all three places
    ''' together.
    ''' </summary>
    Public Sub loadSalesOrderParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As _
         System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When Refresh is checked and the report was already loaded once, no query runs; the abort
        ' flags are raised and the progress bar is hidden. Both branches still reach the shared
        ' display settings after End If.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting ReportReload here makes the next call with Refresh checked take the abort
            ' branch above instead of loading the report again.
            ReportReload = True

            Dim strItem As String
            Dim Mas_Code As Long
            Dim TItemName As String
            Dim IsFirst As Boolean
            Dim rs As ADODB.Recordset
            Dim CloseQty As Double
            Dim GrossVal As Double
            Dim AdjTotal As Double
            Dim PenTotal As Double

            PenTotal = 0
            AdjTotal = 0
            LableHading.Text = "Pending Sale Order Statements - Adjustment Details"

            ' Both items and columns are cleared because the number of columns depends on the unit
            ' and amount filters, so the layout is rebuilt on each load.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            LoadAllHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            LoadAllHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim CostCenterCode As Long
            Dim ConfigItemGrp As MasterConfig.udtMasterItemGrp
            Dim m_tmpstr As String = ""
            ' Gets the settings of the item group that holds the item named in ReportFilters(1),
            ' using master type 6 for items. Its ParameterConfigType later decides which group key
            ' is passed when parameter names are turned into codes.
            ConfigItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(1), 6)))



            Dim VchQry As String
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                VchQry = " vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                VchQry = " vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' The column order fixes the cell indices. With unit "All" the columns are Date, Ref,
            ' Party and Vch at 0–3, then main, alt and sub triples of ordered/adjusted/pending at
            ' 4–12, then Amount at 13 when the flag is "Y", then Remarks. Otherwise the single
            ' triple sits at 4–6, Amount at 7 and Remarks after it.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno./Type", 100, HorizontalAlignment.Center)
            ' ReportFilters(8) holds the unit choice; the query below recognises "All", "Main",
            ' "Alternate" and "Sub".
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

            ' The Amount column exists only when ReportFilters(9) is "Y"; the row builders test
            ' the same flag, so column and cell positions stay aligned.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
            ' The header text turns the five parameter codes in ReportFilters(10) to (14) into
            ' names for display; the query filters below use their own name-to-code lookup.
            Lbl_Header2.Text = "Unit : " & ReportFilters(8) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ""
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)

            ' Date text for the header goes through gGregorianToPersian when the company date type
            ' equals gCompTypeGregorian; otherwise it is formatted as dd-MM-yyyy. The rows below
            ' use the same rule.
            If AppGlobals.Comp_CompanyDateType = gCompTypeGregorian Then
                Lbl_Header5.Text = "Date From : " & gGregorianToPersian(ReportFilters(5)) & " To : " & gGregorianToPersian(ReportFilters(6))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            ' The bin name is added to the header only when bins are enabled, although the query
            ' below always filters on bincode.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            End If

            ' The row buffer has 41 slots. Each row clears slots 0–15, which covers the widest
            ' layout of 15 columns ("All" with Amount). The whole array is handed to ListViewItem,
            ' so slots beyond the real columns stay empty.
            Dim tmpstr(40) As String

            Dim mcode As Long = -1, ItemCode As Long = -1, PartyCode As Long = -1
            Dim CcItem As String

            Dim TransQuery As String
            Dim RItemcode As Long
            Dim ParaQry As String

            TransQuery = " and ip.dated >= " & FormatDateTimeForQry(CDate(ReportFilters(5)), 0, False) & "  and ip.dated <= " & FormatDateTimeForQry(CDate(ReportFilters(6)), 0, False) & " "

            Dim RItemName As String
            Dim QtySplitupForQty As Boolean

            Dim strMarking As String

            Dim IrecSet As ADODB.Recordset, ICount As Integer

            Dim recset As ADODB.Recordset, flag As Boolean, pendqty As Double

            Dim Itypeqty As Double
            Dim ItypeAmt As Double
            Dim tstr1 As String
            Dim tstr2 As String
            Dim tfootflag As Boolean
            Dim AdjQty As Double
            Dim vvqty As Double
            Dim refflag As Boolean

            Dim QRem As String
            Dim TotalMinusAdj As Double
            Dim InterestAmount As Double

            Dim InterestDays As Integer

            Dim LastSoDate As Date
            Dim Sodays As Long


            Dim CurrentRecordQty As Double
            Dim Mainqty As Double
            Dim Altqty As Double
            Dim subQty As Double
            Dim PartyLedName As String
            Dim TmainQty As Double
            Dim Taltqty As Double
            Dim Tsubqty As Double
            Dim RecamtSet As ADODB.Recordset
            Dim tmpMonth, tmpyear As Integer
            Dim recamt As Double
            Dim rateAvg As Double
            Dim RateDifAmount As Double


            Dim puramt As Double
            Dim puradjamt As Double
            Dim Newadjqty As Double
            Dim NewadjAmt As Double
            Dim PurTotal As Double


            Dim TrRateAmt() As String
            Dim TrRateRecSet As ADODB.Recordset

            Dim Avgrate As Double


            Dim PenQty As Double
            Dim PenAmt As Double


            Dim mmcode As Long

            Dim CurrentDate As String
            Dim DocNo As String
            Dim VchType As Integer
            Dim mess As String
            Dim DueDate As String
            Dim internalRefCode As Long
            Dim internalRef As String
            Dim vchcode As Long
            Dim amt As Double

            Dim strQry As String


            Dim Tmpmcode As Long

            Dim Tmpitemcode As Long

            Dim TmpMethod As Integer

            Dim IntMBaseQty As Double
            Dim IntAbaseQty As Double
            Dim IntMpBaseQty As Double

            Dim strQuery As String
            Dim RowIndex As Long
            Dim ColIndex As Integer

            Dim VchRef As Long

            Dim TmpOuterCnt As Integer

            Dim TransQty As Double

            Dim MItemName As String
            Dim CatCode As Long
            Dim MParaCode As Long
            Dim CatRecAvlStatus As Boolean
            Dim RItemType As Long
            Dim RRunningDate As String
            Dim RCheckQStatus As Boolean
            Dim RPQty As Double

            Dim rItemAmount As Double

            Dim Mqty As Double
            Dim Aqty As Double
            Dim Sqty As Double

            Dim QtoData As Boolean
            Dim QtoReportQty As Double

            Dim TmpQtoMkey As Long
            Dim TmpQtoAkey As Long
            Dim TmpQtoSkey As Long

            Dim ItmOpColumns As Integer


            Dim VchRefGroup As Boolean

            Dim AdjDetails() As String
            Dim rsitemref As ADODB.Recordset
            Dim AdjgrpQty As Double
            Dim oldGrpQty As Double
            Dim BaseQty As Double

            Dim Itype As Integer

            Dim TotalAvlQty As Double
            Dim CatAvlQty As Double



            Dim AdjQtyStr As String
            Dim AdjAmtStr As String
            Dim curAdjAmt As Double
            Dim CompTotamt As Double

            Dim TotOrdAmount As Double
            Dim TotAdjAmount As Double
            Dim TotPenAmount As Double

            Dim AdjMqty As Double
            Dim AdjAqty As Double
            Dim AdjSqty As Double

            Dim PenMqty As Double
            Dim PenAqty As Double
            Dim PenSqty As Double

            Dim itemLoopCnt As Integer

            Dim RowAmount As Double


            Dim amount As Double
            Dim toqty As Double
            Dim taqty As Double
            Dim tsqty As Double
            Dim orateAvg As Double
            Dim LastRowAmt As Double

            Dim master1colindex As Integer

            ' Query for the order lines. ReportFilters(7) is inserted as a column name, so the
            ' party-name subquery returns whichever master1 column it names. The series comes from
            ' tran1 for the same voucher code.
            strQuery = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' The summed quantity columns follow the unit. "All" returns three aliases (tmqty1,
            ' taqty1, tsqty1) and every other unit returns one (tqty1); the row builders read the
            ' matching aliases.
            If ReportFilters(8) = "All" Then
                strQuery = strQuery & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"

            ElseIf ReportFilters(8) = "Main" Then
                strQuery = strQuery & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                strQuery = strQuery & "sum(AltQty) as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                strQuery = strQuery & "sum(SubQty) as tqty1"
            End If
            strQuery = strQuery & ",sum(amount) as amt"


            ' Val turns the refcode and voucher-code filters into numbers, so a non-numeric filter
            ' becomes 0 and the query still runs.
            strQuery = strQuery & "  from vchitemref where  " & _
                                               " refcode=" & Val(ReportFilters(15)) & " and method=1 and vchcode=" & Val(ReportFilters(4)) & " "
            strQuery = strQuery & "  and dated >= " & FormatDateTimeForQry(CDate(ReportFilters(5)), 0, False) & "  and dated <= " & FormatDateTimeForQry(CDate(ReportFilters(6)), 0, False) & " "
            ' Names are mapped to codes with MasterName2Code using master types 6 (item), 2
            ' (party), 11 (MC) and 130 (bin). All four are always part of the filter.
            strQuery = strQuery & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130) & ""

            Dim para1 As Integer

            ' Each non-empty parameter name is looked up as a code. When the lookup returns 0, the
            ' column is compared with the raw text; otherwise it is compared with the fixed prefix
            ' string joined to the code. In ParameterConfig mode the lookup is given -1 as the
            ' group key.
            If ConfigItemGrp.ParameterConfigType = enumParameterConfigType.ParameterConfig Then
                If ReportFilters(10) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para1 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para2 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para3 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then

                    para1 = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)

                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para4 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then

                    para1 = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)

                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para5 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
            Else
                ' In the other configuration mode, the parameter lookups are limited to the item's
                ' parent group, found from the item code.
                Dim ItemGrKey As Long
                ItemGrKey = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(1), 6))
                If ReportFilters(10) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, ItemGrKey)
                    If para1 = 0 Then

                        m_tmpstr = m_tmpstr & " and para1 = '" & ReportFilters(10) & "'"
                    Else

                        m_tmpstr = m_tmpstr & " and para1 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, ItemGrKey)
                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para2 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, ItemGrKey)
                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para3 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then

                    para1 = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, ItemGrKey)

                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para4 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    para1 = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, ItemGrKey)
                    If para1 = 0 Then
                        m_tmpstr = m_tmpstr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        m_tmpstr = m_tmpstr & " and para5 = '" & "@#@#@#" & para1 & "'"
                    End If
                End If
            End If

            ' Grouping by voucher and reference fields gives one summed row per order voucher and
            ' reference. Ordering by date and then voucher keeps the listing in date order.
            strQuery = strQuery & m_tmpstr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"

            rs = New ADODB.Recordset

            rs = gdb.RunSqlQueryReturn(strQuery, 1)
            Dim RecordPosition As Integer
            ' RecordPosition starts at 1 so the first row already moves the progress bar. The
            ' order-level amount totals and the per-unit adjusted and pending totals are reset
            ' before the loop.
            RecordPosition = 1
            TotOrdAmount = 0
            TotAdjAmount = 0
            TotPenAmount = 0

            AdjMqty = 0
            AdjAqty = 0
            AdjSqty = 0

            PenMqty = 0
            PenAqty = 0
            PenSqty = 0

            Do While rs.EOF = False

                ' The abort flag is checked before each order row. Rows already added stay in the
                ' list when the loop exits early.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Progress is a percentage of the order rows. With 4 rows the bar reads 25, 50, 75
                ' and then 100; adjustment rows do not move it.
                PrgressBar.Value = (RecordPosition / rs.RecordCount) * 100
                RecordPosition = RecordPosition + 1
                ' The shared cell buffer is reused for every row, so stale text from the previous
                ' row must be cleared before filling.
                tmpstr(0) = ""
                tmpstr(1) = ""
                tmpstr(2) = ""
                tmpstr(3) = ""
                tmpstr(4) = ""
                tmpstr(5) = ""
                tmpstr(6) = ""
                tmpstr(7) = ""
                tmpstr(8) = ""
                tmpstr(9) = ""
                tmpstr(10) = ""
                tmpstr(11) = ""
                tmpstr(12) = ""
                tmpstr(13) = ""
                tmpstr(14) = ""
                tmpstr(15) = ""


                ColIndex = 0

                ' The running pending quantities and the rate are reset for each order row,
                ' because the adjustment rows that follow work down from this order's own
                ' quantities.
                PenQty = 0
                toqty = 0
                taqty = 0
                tsqty = 0
                orateAvg = 0

                If AppGlobals.Comp_CompanyDateType = gCompTypeGregorian Then
                    tmpstr(ColIndex) = gGregorianToPersian(rs.Fields("dated").Value)
                Else
                    tmpstr(ColIndex) = Format(CDate(rs.Fields("dated").Value), "dd-MM-yyyy")
                End If
                ColIndex = ColIndex + 1
                If IsDBNull(rs.Fields("refno").Value) = False Then tmpstr(ColIndex) = Trim(rs.Fields("refno").Value)
                ColIndex = ColIndex + 1
                If IsDBNull(rs.Fields("pname").Value) = False Then tmpstr(ColIndex) = rs.Fields("pname").Value
                ColIndex = ColIndex + 1
                ' The voucher cell joins the trimmed voucher number and the short name of the
                ' voucher type, for example "15/SO".
                tmpstr(ColIndex) = Trim(rs.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                ColIndex = ColIndex + 1


                ' An order row fills only the "ordered" cell of each triple (columns 4, 7 and 10)
                ' and leaves the adjusted and pending cells blank. Those cells are filled on the
                ' adjustment rows.
                If ReportFilters(8) = "All" Then
                    If IsDBNull(rs.Fields("tmqty1").Value) = False Then
                        tmpstr(ColIndex) = FormatDecimal(rs.Fields("tmqty1").Value, 2)
                        ' A footer slot that is still blank is set to 0 first, so the addition
                        ' that follows works on a number. The sum is then stored again as text
                        ' rounded to 2 decimals.
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                            Throw_Total_Footer(ColIndex) = 0
                        End If
                        Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(rs.Fields("tmqty1").Value), 2)
                    End If
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    If IsDBNull(rs.Fields("taqty1").Value) = False Then
                        tmpstr(ColIndex) = FormatDecimal(rs.Fields("taqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                            Throw_Total_Footer(ColIndex) = 0
                        End If
                        Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(rs.Fields("taqty1").Value), 2)
                    End If
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    If IsDBNull(rs.Fields("tsqty1").Value) = False Then
                        tmpstr(ColIndex) = FormatDecimal(rs.Fields("tsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                            Throw_Total_Footer(ColIndex) = 0
                        End If
                        Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(rs.Fields("tsqty1").Value), 2)
                    End If
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    ' The rate per unit always uses the main quantity, even though alt and sub are
                    ' shown too. An amount of 1000 for 40 main gives a rate of 25. With a zero
                    ' main quantity the rate stays 0, and so do the pending amounts.
                    If IsDBNull(rs.Fields("amt").Value) = False Then amount = rs.Fields("amt").Value Else amount = 0
                    If IsDBNull(rs.Fields("tmqty1").Value) = False Then toqty = rs.Fields("tmqty1").Value
                    If IsDBNull(rs.Fields("taqty1").Value) = False Then taqty = rs.Fields("taqty1").Value
                    If IsDBNull(rs.Fields("tsqty1").Value) = False Then tsqty = rs.Fields("tsqty1").Value
                    If toqty <> 0 Then orateAvg = amount / toqty
                Else
                    If IsDBNull(rs.Fields("tqty1").Value) = False Then
                        tmpstr(ColIndex) = FormatDecimal(rs.Fields("tqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                            Throw_Total_Footer(ColIndex) = 0
                        End If
                        Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(rs.Fields("tqty1").Value), 2)
                    End If
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1
                    If IsDBNull(rs.Fields("amt").Value) = False Then amount = rs.Fields("amt").Value Else amount = 0
                    If IsDBNull(rs.Fields("tqty1").Value) = False Then PenQty = rs.Fields("tqty1").Value
                    If PenQty <> 0 Then orateAvg = amount / PenQty
                End If
                ' LastRowAmt keeps the amount last added to the footer for this order, so later
                ' rows can replace it in the total instead of adding to it.
                LastRowAmt = Math.Abs(amount)
                ' The amount cell and its footer always use the absolute value; a negative sum
                ' such as -1000 is shown and added as 1000.
                If ReportFilters(9) = "Y" Then
                    If amount < 0 Then
                        tmpstr(ColIndex) = FormatDecimal(amount * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                            Throw_Total_Footer(ColIndex) = 0
                        End If
                        Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + (amount * -1), 2)
                        ColIndex = ColIndex + 1
                    Else
                        tmpstr(ColIndex) = FormatDecimal(amount, 2)
                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                            Throw_Total_Footer(ColIndex) = 0
                        End If
                        Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + (amount), 2)
                        ColIndex = ColIndex + 1
                    End If
                End If
                ' The Remarks cell is always blank and is written last, so its index follows the
                ' optional Amount column.
                tmpstr(ColIndex) = ""
                ColIndex = ColIndex + 1

                ' The Tag keeps "vchcode;series;vchtype;" with a trailing separator. Order and
                ' adjustment rows use the same format, so code that reads the selected row can
                ' treat them alike.
                Dim lvItem As New ListViewItem((tmpstr))
                lvItem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvItem)


                ' Query for the adjustments against the current order's refcode: method=2 rows in
                ' the same date range. This query does not filter on item, party, MC, bin or
                ' parameters.
                strQuery = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"

                If ReportFilters(8) = "All" Then
                    ' The sums are negated so that each adjustment is a quantity to take away from
                    ' the ordered total; a summed value of -10 is shown as 10 and reduces the
                    ' pending quantity by 10.
                    strQuery = strQuery & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"

                ElseIf ReportFilters(8) = "Main" Then
                    strQuery = strQuery & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    strQuery = strQuery & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    strQuery = strQuery & "sum(SubQty)*-1 as tqty1"
                End If

                ' The two refcode conditions can both hold, because the order rows were already
                ' limited to the refcode in ReportFilters(15).
                strQuery = strQuery & "  from vchitemref where  " & _
                                                   " refcode=" & Val(ReportFilters(15)) & " and method=2 and refcode=" & rs.Fields("refcode").Value & ""
                strQuery = strQuery & " and dated >= " & FormatDateTimeForQry(CDate(ReportFilters(5)), 0, False) & "  and dated <= " & FormatDateTimeForQry(CDate(ReportFilters(6)), 0, False) & " "

                strQuery = strQuery & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"

                recset = New ADODB.Recordset
                recset = gdb.RunSqlQueryReturn(strQuery, 1)

                ' Each adjustment row leaves the date, reference, party and voucher cells as they
                ' come from the adjustment itself, and fills the adjusted and pending cells of
                ' each triple.
                Do While recset.EOF = False

                    tmpstr(0) = ""
                    tmpstr(1) = ""
                    tmpstr(2) = ""
                    tmpstr(3) = ""
                    tmpstr(4) = ""
                    tmpstr(5) = ""
                    tmpstr(6) = ""
                    tmpstr(7) = ""
                    tmpstr(8) = ""
                    tmpstr(9) = ""
                    tmpstr(10) = ""
                    tmpstr(11) = ""
                    tmpstr(12) = ""
                    tmpstr(13) = ""
                    tmpstr(14) = ""
                    tmpstr(15) = ""

                    ColIndex = 0
                    If AppGlobals.Comp_CompanyDateType = gCompTypeGregorian Then
                        tmpstr(ColIndex) = gGregorianToPersian(recset.Fields("dated").Value)
                    Else
                        tmpstr(ColIndex) = Format(CDate(recset.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    ColIndex = ColIndex + 1
                    If IsDBNull(recset.Fields("refno").Value) = False Then tmpstr(ColIndex) = Trim(recset.Fields("refno").Value)
                    ColIndex = ColIndex + 1
                    If IsDBNull(recset.Fields("pname").Value) = False Then tmpstr(ColIndex) = recset.Fields("pname").Value
                    ColIndex = ColIndex + 1
                    tmpstr(ColIndex) = Trim(recset.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(recset.Fields("vchtype").Value)
                    ColIndex = ColIndex + 1

                    ' For each unit the adjusted cell shows this adjustment and the pending cell
                    ' shows what is left. For example, ordered 40 with adjustments of 15 and then
                    ' 10 shows pending 25 and then 15. The running value carries on across this
                    ' order's adjustment rows.
                    If ReportFilters(8) = "All" Then
                        tmpstr(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If IsDBNull(recset.Fields("tmqty1").Value) = False Then
                            tmpstr(ColIndex) = FormatDecimal(recset.Fields("tmqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                Throw_Total_Footer(ColIndex) = 0
                            End If
                            Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(recset.Fields("tmqty1").Value), 2)
                        End If
                        ColIndex = ColIndex + 1
                        ' The subtraction reads the field without the null check used just above,
                        ' so it relies on the summed quantity being present on adjustment rows.
                        toqty = toqty - recset.Fields("tmqty1").Value
                        tmpstr(ColIndex) = FormatDecimal(toqty, 2)
                        ColIndex = ColIndex + 1
                        tmpstr(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If IsDBNull(recset.Fields("taqty1").Value) = False Then
                            tmpstr(ColIndex) = FormatDecimal(recset.Fields("taqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                Throw_Total_Footer(ColIndex) = 0
                            End If
                            Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(recset.Fields("taqty1").Value), 2)
                        End If
                        ColIndex = ColIndex + 1
                        taqty = taqty - recset.Fields("taqty1").Value
                        tmpstr(ColIndex) = FormatDecimal(taqty, 2)
                        ColIndex = ColIndex + 1
                        tmpstr(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If IsDBNull(recset.Fields("tsqty1").Value) = False Then
                            tmpstr(ColIndex) = FormatDecimal(recset.Fields("tsqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                Throw_Total_Footer(ColIndex) = 0
                            End If
                            Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(recset.Fields("tsqty1").Value), 2)
                        End If
                        ColIndex = ColIndex + 1
                        tsqty = tsqty - recset.Fields("tsqty1").Value
                        tmpstr(ColIndex) = FormatDecimal(tsqty, 2)
                        ColIndex = ColIndex + 1
                        ' The pending amount prices the remaining main quantity at the order's
                        ' rate: 15 left at a rate of 25 gives 375.
                        PenAmt = orateAvg * toqty
                    Else
                        tmpstr(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If IsDBNull(recset.Fields("tqty1").Value) = False Then
                            tmpstr(ColIndex) = FormatDecimal(recset.Fields("tqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                Throw_Total_Footer(ColIndex) = 0
                            End If
                            Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + CDbl(recset.Fields("tqty1").Value), 2)
                        End If
                        ColIndex = ColIndex + 1
                        ' In single-unit mode PenQty runs down the same way: ordered 30 less an
                        ' adjustment of 12 leaves 18, worth 18 × 20 = 360 at the rate from the
                        ' order row.
                        PenQty = PenQty - recset.Fields("tqty1").Value
                        tmpstr(ColIndex) = FormatDecimal(PenQty, 2)
                        ColIndex = ColIndex + 1
                        PenAmt = orateAvg * PenQty
                    End If
                    ' The amount cell on an adjustment row shows the pending amount. The footer
                    ' moves by the change from LastRowAmt, so each order's share of the total ends
                    ' as its last pending amount. For example, 1000 on the order row, then 625
                    ' (+625 − 1000) and then 375 (+375 − 625) leaves a net 375.
                    If ReportFilters(9) = "Y" Then
                        ' A negative pending amount is shown and counted as its absolute value,
                        ' matching the way the order row handles its amount.
                        If PenAmt < 0 Then
                            tmpstr(ColIndex) = FormatDecimal(PenAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                Throw_Total_Footer(ColIndex) = 0
                            End If
                            Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + (PenAmt * -1) - LastRowAmt, 2)
                            LastRowAmt = PenAmt * -1
                            ColIndex = ColIndex + 1
                        Else
                            tmpstr(ColIndex) = FormatDecimal(PenAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                Throw_Total_Footer(ColIndex) = 0
                            End If
                            Throw_Total_Footer(ColIndex) = FormatDecimal(Throw_Total_Footer(ColIndex) + (PenAmt) - LastRowAmt, 2)
                            LastRowAmt = PenAmt
                            ColIndex = ColIndex + 1
                        End If
                    End If
                    tmpstr(ColIndex) = ""
                    ColIndex = ColIndex + 1

                    ' lvItem is reassigned to a new ListViewItem for each adjustment row, so rows
                    ' already added to the list are not changed.
                    lvItem = New ListViewItem((tmpstr))
                    lvItem.Tag = recset.Fields("vchcode").Value & ";" & recset.Fields("series").Value & ";" & recset.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvItem)
                    recset.MoveNext()
                Loop
                ' Each adjustment recordset is closed before moving to the next order, because a
                ' new one is opened for every order row.
                recset.Close()
                rs.MoveNext()
            Loop
            rs.Close()
        End If

        ' These display settings run after both branches, so the list is set to details view with
        ' gridlines and full-row selection even when the load was aborted.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The saved column layout is applied under the key "SalesOrderParadet" after the columns
        ' have been rebuilt, so it affects the current set of columns.
        setColumnOrderAndSize("SalesOrderParadet", MastList)
        ' Both flags are set True at the end of every call, whether it loaded or aborted. The
        ' progress bar is hidden, and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub


End Class
