' Fills a ListView with a pending-quantity report for one voucher, item, party, MC and bin within
' a date range. Each order row is followed by the adjustment rows that share its reference. One
' query returns the Method 1 order rows. For each of them, a second query fetches the Method 2
' rows with the same refcode, and a running balance carried over from the order row shows what is
' still pending after each adjustment. The column layout, cell filling and footer totals all
' follow the same filter flags, so the three must be changed together. Throw_Total_Footer is
' indexed like the row cells and keeps per-column totals across all rows.
Partial Public Class MixReport2


    Public Sub loadPurchaseQuotationdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' When refresh is ticked and a report has already been loaded, nothing is rebuilt. The
        ' abort flag is raised so that a loop still running in an earlier call stops at its next
        ' check, and the progress bar is hidden.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' The flag is raised before the build starts, so a later call with refresh ticked
            ' takes the abort branch instead of starting a second load.
            ReportReload = True

            Dim cgTot As Double = 0.0
            Dim cgGTot As Double = 0.0

            LableHading.Text = "Pending Sale Quotation Statements - Adjustment Details"


            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim pargroupcode As Long = -1
            ' The name in filter slot 2 is looked up as a type 6 master, and its parent group code
            ' is taken. That group's settings then decide which parameter configuration is loaded.
            pargroupcode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
            Dim masterg As MasterConfig.udtMasterItemGrp = ItemGroupSrv.LoadItemGrpMaster(pargroupcode)
            ' A group whose ParameterConfigType is 0 falls back to the -1 code, so the
            ' configuration is loaded for -1 rather than for the group.
            If masterg.ParameterConfigType = 0 Then pargroupcode = -1
            Dim ParameterConfig As ConfigurationInfo.udtInvParameterSetting
            ParameterConfig = Configuration.LoadConfigParameter(pargroupcode)

            Dim fp1 As Boolean
            Dim fp2 As Boolean
            Dim fp3 As Boolean
            Dim fp4 As Boolean
            Dim fp5 As Boolean


            ' SrNo is the count of parameter columns to show, and the flags are cumulative. For
            ' example, SrNo 3 turns on P1 to P3. Any value outside 1 to 5 leaves all five flags
            ' False, so no parameter column is added and no parameter cell is filled.
            If ParameterConfig.SrNo = 1 Then
                fp1 = True
            ElseIf ParameterConfig.SrNo = 2 Then
                fp1 = True
                fp2 = True
            ElseIf ParameterConfig.SrNo = 3 Then
                fp1 = True
                fp2 = True
                fp3 = True
            ElseIf ParameterConfig.SrNo = 4 Then
                fp1 = True
                fp2 = True
                fp3 = True
                fp4 = True
            ElseIf ParameterConfig.SrNo = 5 Then
                fp1 = True
                fp2 = True
                fp3 = True
                fp4 = True
                fp5 = True
            End If

            ' Columns are added in exactly the order in which the loops below write cells and
            ' footer slots. Inserting or moving a column here without the matching change in both
            ' loops puts values under the wrong heading.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            ' Parameter columns appear only when filter slot 11 is "Y". The same test and the same
            ' fp flags guard the parameter cells in both loops, which keeps the cell positions
            ' aligned with the columns.
            If ReportFilters(11) = "Y" Then

                If fp1 = True Then MastList.Columns.Add("P1(" & ParameterConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                If fp2 = True Then MastList.Columns.Add("P2(" & ParameterConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                If fp3 = True Then MastList.Columns.Add("P3(" & ParameterConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                If fp4 = True Then MastList.Columns.Add("P4(" & ParameterConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                If fp5 = True Then MastList.Columns.Add("P5(" & ParameterConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
            ' In "All" mode there are three blocks of ordered, adjusted and pending columns (main,
            ' alternate and sub), each followed by its own per-unit price when prices are on. Any
            ' other unit mode gets a single block. The final Price and Amount pair below is added
            ' in both cases.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub. Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Pen. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Ord. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pen. Qty", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            Lbl_Header2.Text = "Unit : " & ReportFilters(8)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ' Dates use the company date format when the company date type is CDTAF and dd-MM-yyyy
            ' otherwise. The same choice is made for every row, so the header and the rows stay
            ' consistent.
            If AppGlobals.Comp_CompanyDateType = CDTAF Then
                Lbl_Header5.Text = "From : " & ToCompanyDate(ReportFilters(5)) & " To : " & ToCompanyDate(ReportFilters(6))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If
            ' The bin name is shown only when bins are enabled. The query still filters on the bin
            ' code either way.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2) & " , Bin Name : " & ReportFilters(3)
            Else
                Lbl_Header3.Text = "MC Name : " & ReportFilters(2)
            End If
            ' masterrec is reused for every row, and selqty is its write cursor. selqty also
            ' indexes Throw_Total_Footer, so each total lands under the same column as the cell
            ' that fed it.
            Dim masterrec(0 To 40) As String
            Dim selqty As Long = -1
            Dim selAmt As Double = 0
            Dim amount As Double = 0.0
            Dim Mainqty As Double = 0
            Dim AltQty As Double = 0
            Dim subqty As Double = 0
            Dim para1 As String = ""
            Dim para2 As String = ""
            Dim para3 As String = ""
            Dim para4 As String = ""
            Dim para5 As String = ""
            Dim tQty As Long = -1
            Dim tmpcnd As String = " and ip.dated>=" & DateToSql(CDate(ReportFilters(5)), 0, False) & "  and ip.dated<=" & DateToSql(CDate(ReportFilters(6)), 0, False) & ""

            Dim amtr As Long = -1
            ' The party name comes from whichever master1 column is named in filter slot 7,
            ' spliced into a subquery. The series code of each voucher is read from tran1 for use
            ' in the drill-down tag.
            Dim sql As String = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,para1,para2,para3,para4,para5,mccode,method,partycode," & "(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ' The unit mode chooses the summed columns. "All" produces tmqty1, taqty1 and tsqty1,
            ' while Main, Alternate and Sub each produce a single tqty1. The loops read those
            ' exact aliases, so renaming one here breaks the field lookups.
            If ReportFilters(8) = "All" Then
                sql = sql & "sum(Mainqty) as tmqty1,sum(AltQty) as taqty1,sum(SubQty) as tsqty1"
            ElseIf ReportFilters(8) = "Main" Then
                sql = sql & "sum(Mainqty) as tqty1"
            ElseIf ReportFilters(8) = "Alternate" Then
                sql = sql & "sum(AltQty) as tqty1"
            ElseIf ReportFilters(8) = "Sub" Then
                sql = sql & "sum(SubQty) as tqty1"
            End If
            sql = sql & ",sum(amount) as amt"
            ' Only Method 1 rows of the record type in slot 10 and the voucher code in slot 4 are
            ' listed at this level. Their adjustments are fetched per row further down.
            sql = sql & "  from vchitemref where rectype=" & ReportFilters(10) & " and method=1 and vchcode=" & ReportFilters(4) & ""
            sql = sql & "  and dated>=" & DateToSql(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(6)), 0, False) & ""
            ' Names from the filters are turned into codes with MasterName2Code, using the master
            ' type number that goes with each kind of name. All four codes must match for a row to
            ' be selected.
            sql = sql & "  and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and mccode=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(3), 130, 0) & ""
            ' Grouping adds up the quantity and amount of lines that share the same reference,
            ' voucher, parameters, date, bin, MC and party. Each order reference usually becomes
            ' one outer row, ordered by date and voucher.
            sql = sql & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,para1,para2,para3,para4,para5,dated,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"

            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            Dim tmpcounter As Integer
            tmpcounter = 1
            Dim cgvchqty As Double = 0.0
            Dim cgGvchqty As Double = 0.0
            Dim cgvchmqty As Double = 0.0
            Dim cgvchaqty As Double = 0.0
            Dim cgvchsqty As Double = 0.0
            Dim cgGvchmqty As Double = 0.0
            Dim cgGvchaqty As Double = 0.0
            Dim cgGvchsqty As Double = 0.0
            Dim cgGvchAmt As Double = 0.0

            Dim prate As Double = 0.0
            Dim amt1 As Double = 0.0
            ' Each outer row adds one order line to the list and then immediately adds its
            ' adjustment lines, so the adjustments always sit directly under the order they
            ' reduce.
            While rs.EOF = False

                ' The abort flag is checked once per order row. The inner loop for one reference
                ' runs to its end before the next check.
                If AppGlobals.reportAbort = True Then Exit While
                ' The counter starts at 1, so the first row already moves the bar. For example,
                ' row 3 of 12 gives 25.
                PrgressBar.Value = tmpcounter / rs.RecordCount * 100
                tmpcounter = tmpcounter + 1
                ' Only slots 0 to 15 are blanked. Every slot the row uses is written again below,
                ' in column order.
                masterrec(0) = ""
                masterrec(1) = ""
                masterrec(2) = ""
                masterrec(3) = ""
                masterrec(4) = ""
                masterrec(5) = ""
                masterrec(6) = ""
                masterrec(7) = ""
                masterrec(8) = ""
                masterrec(9) = ""
                masterrec(10) = ""
                masterrec(11) = ""
                masterrec(12) = ""
                masterrec(13) = ""
                masterrec(14) = ""
                masterrec(15) = ""
                ' The per-order running balances and the rate are reset here. The inner loop reads
                ' them after this row is built, so they carry the state of this order only.
                selqty = 0
                cgvchqty = 0
                cgvchmqty = 0
                cgvchaqty = 0
                cgvchsqty = 0
                prate = 0
                para1 = ""
                para2 = ""
                para3 = ""
                para4 = ""
                para5 = ""
                If AppGlobals.Comp_CompanyDateType = CDTAF Then
                    masterrec(selqty) = ToCompanyDate(rs.Fields("dated").Value)
                Else
                    masterrec(selqty) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                selqty = selqty + 1
                masterrec(selqty) = Trim(rs.Fields("vchno").Value)
                selqty = selqty + 1
                masterrec(selqty) = rs.Fields("pname").Value
                selqty = selqty + 1
                masterrec(selqty) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                selqty = selqty + 1

                If ReportFilters(11) = "Y" Then
                    If fp1 Then
                        ' A null parameter leaves the cell blank, but selqty still advances so
                        ' that the following cells keep their column positions.
                        If Not IsDBNull(rs.Fields("Para1").Value) Then
                            para1 = rs.Fields("Para1").Value
                            masterrec(selqty) = para1
                        End If
                        selqty = selqty + 1
                    End If

                    If fp2 Then
                        If Not IsDBNull(rs.Fields("Para2").Value) Then
                            para2 = rs.Fields("Para2").Value
                            masterrec(selqty) = para2
                        End If
                        selqty = selqty + 1
                    End If
                    If fp3 Then
                        If Not IsDBNull(rs.Fields("Para3").Value) Then
                            para3 = rs.Fields("Para3").Value
                            masterrec(selqty) = para3
                        End If
                        selqty = selqty + 1
                    End If
                    If fp4 Then
                        If Not IsDBNull(rs.Fields("Para4").Value) Then
                            para4 = rs.Fields("Para4").Value
                            masterrec(selqty) = para4
                        End If
                        selqty = selqty + 1
                    End If

                    If fp5 Then
                        If Not IsDBNull(rs.Fields("Para5").Value) Then
                            para5 = rs.Fields("Para5").Value
                            masterrec(selqty) = para5
                        End If
                        selqty = selqty + 1
                    End If
                End If
                If ReportFilters(8) = "All" Then
                    masterrec(selqty) = FormatDecimal(rs.Fields("tmqty1").Value, 2)
                    ' A blank footer slot is seeded with 0 so that CDbl can parse it. The running
                    ' total is kept as a string with 2 decimals and is parsed back on every
                    ' addition.
                    If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                        Throw_Total_Footer(selqty) = 0
                    End If
                    Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs.Fields("tmqty1").Value), 2)
                    ' On the order row, the adjusted and pending cells of the block stay blank.
                    ' Those values appear only on the adjustment rows below.
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    If ReportFilters(9) = "Y" Then
                        ' The per-unit price of each block is the group amount divided by that
                        ' block's own quantity. For example, amount 1000 and quantity 100 give
                        ' 10.00.
                        masterrec(selqty) = FormatDecimal(rs.Fields("amt").Value / rs.Fields("tmqty1").Value, 2)
                        selqty = selqty + 1
                    End If
                    masterrec(selqty) = FormatDecimal(rs.Fields("taqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                        Throw_Total_Footer(selqty) = 0
                    End If
                    Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs.Fields("taqty1").Value), 2)
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    If ReportFilters(9) = "Y" Then
                        masterrec(selqty) = FormatDecimal(rs.Fields("amt").Value / rs.Fields("taqty1").Value, 2)
                        selqty = selqty + 1
                    End If
                    masterrec(selqty) = FormatDecimal(rs.Fields("tsqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                        Throw_Total_Footer(selqty) = 0
                    End If
                    Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs.Fields("tsqty1").Value), 2)
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    If ReportFilters(9) = "Y" Then
                        masterrec(selqty) = FormatDecimal(rs.Fields("amt").Value / rs.Fields("tsqty1").Value, 2)
                        selqty = selqty + 1
                    End If
                    ' These values become the starting point for the adjustment rows. The three
                    ' quantities open the running pending balances, and prate is fixed from the
                    ' main quantity. For example, amount 1000 and main quantity 100 give a rate of
                    ' 10. A zero quantity gives a rate of 0.
                    selAmt = rs.Fields("amt").Value
                    cgvchmqty = rs.Fields("tmqty1").Value
                    cgvchaqty = rs.Fields("taqty1").Value
                    cgvchsqty = rs.Fields("tsqty1").Value
                    If cgvchmqty <> 0 Then prate = selAmt / cgvchmqty Else prate = 0

                Else
                    masterrec(selqty) = FormatDecimal(rs.Fields("tqty1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                        Throw_Total_Footer(selqty) = 0
                    End If
                    Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs.Fields("tqty1").Value), 2)
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    masterrec(selqty) = ""
                    selqty = selqty + 1
                    selAmt = rs.Fields("amt").Value
                    cgvchqty = rs.Fields("tqty1").Value
                    ' In single-unit mode the rate comes from the chosen unit's quantity, and only
                    ' cgvchqty carries the balance into the inner loop.
                    If cgvchqty <> 0 Then prate = selAmt / cgvchqty Else prate = 0

                End If

                ' The final Price column shows prate. Amount shows the group amount without its
                ' sign, and the footer adds the unsigned value. For example, -500 shows as 500 and
                ' adds 500.
                If ReportFilters(9) = "Y" Then
                    masterrec(selqty) = FormatDecimal(prate, 2)
                    selqty = selqty + 1
                    If selAmt < 0 Then
                        masterrec(selqty) = FormatDecimal(selAmt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                            Throw_Total_Footer(selqty) = 0
                        End If
                        Throw_Total_Footer(selqty) = FormatDecimal(Throw_Total_Footer(selqty) + (selAmt * -1), 2)
                        selqty = selqty + 1

                    Else
                        masterrec(selqty) = FormatDecimal(selAmt, 2)
                        If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                            Throw_Total_Footer(selqty) = 0
                        End If
                        Throw_Total_Footer(selqty) = FormatDecimal(Throw_Total_Footer(selqty) + selAmt, 2)
                        selqty = selqty + 1
                    End If
                End If
                Dim lvi As New System.Windows.Forms.ListViewItem(masterrec)
                ' The tag holds the voucher code, series and voucher type, each followed by a
                ' semicolon, for drill-down from the selected row.
                lvi.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvi)

                ' The adjustment query selects the same columns as the order query, but each
                ' quantity sum is multiplied by -1. For example, with 100 ordered and an
                ' adjustment that sums to -30, the cell shows 30 and the pending balance becomes
                ' 70.
                sql = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5,method,partycode,sum(amount) as amt ,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                If ReportFilters(8) = "All" Then
                    sql = sql & "sum(Mainqty)*-1 as tmqty1,sum(AltQty)*-1 as taqty1,sum(SubQty)*-1 as tsqty1"
                ElseIf ReportFilters(8) = "Main" Then
                    sql = sql & "sum(Mainqty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Alternate" Then
                    sql = sql & "sum(AltQty)*-1 as tqty1"
                ElseIf ReportFilters(8) = "Sub" Then
                    sql = sql & "sum(SubQty)*-1 as tqty1"
                End If
                ' Only Method 2 rows with this order's refcode and the same record type are read.
                ' Because the date range is applied here as well, adjustments dated outside it do
                ' not reduce the pending balance.
                sql = sql & "  from vchitemref where rectype=" & ReportFilters(10) & " and method=2 and refcode=" & rs.Fields("refcode").Value & " "
                sql = sql & "  and dated>=" & DateToSql(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(6)), 0, False) & ""
                ' Amount is part of this grouping, so adjustment lines that differ only in amount
                ' come out as separate rows.
                sql = sql & " group by itemcode,refcode,amount,refno,vchcode,vchno,vchtype,duedate,dated,para1,para2,para3,para4,para5,bincode,mccode,method,partycode order by dated,vchcode,vchno,refcode"
                Dim rs2 As New ADODB.Recordset
                rs2 = QueryExecutor.RunSqlQueryReturn(sql, 1)

                ' Each adjustment row blanks the reused array again and writes its own date,
                ' voucher, party and type. Parameter cells are filled from this row's values.
                While rs2.EOF = False
                    masterrec(0) = ""
                    masterrec(1) = ""
                    masterrec(2) = ""
                    masterrec(3) = ""
                    masterrec(4) = ""
                    masterrec(5) = ""
                    masterrec(6) = ""
                    masterrec(7) = ""
                    masterrec(8) = ""
                    masterrec(9) = ""
                    masterrec(10) = ""
                    masterrec(11) = ""
                    masterrec(12) = ""
                    masterrec(13) = ""
                    masterrec(14) = ""
                    masterrec(15) = ""
                    selqty = 0
                    If AppGlobals.Comp_CompanyDateType = CDTAF Then
                        masterrec(selqty) = ToCompanyDate(rs2.Fields("dated").Value)
                    Else
                        masterrec(selqty) = Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    selqty = selqty + 1
                    masterrec(selqty) = Trim(rs2.Fields("vchno").Value)
                    selqty = selqty + 1
                    masterrec(selqty) = rs2.Fields("pname").Value
                    selqty = selqty + 1
                    masterrec(selqty) = MasterData.Vchtype2ShortName(rs2.Fields("vchtype").Value)
                    selqty = selqty + 1
                    If ReportFilters(11) = "Y" Then
                        If fp1 Then
                            If Not IsDBNull(rs2.Fields("Para1").Value) Then
                                para1 = rs2.Fields("Para1").Value
                                masterrec(selqty) = para1
                            End If
                            selqty = selqty + 1
                        End If

                        If fp2 Then
                            If Not IsDBNull(rs2.Fields("Para2").Value) Then
                                para2 = rs2.Fields("Para2").Value
                                masterrec(selqty) = para2
                            End If
                            selqty = selqty + 1
                        End If
                        If fp3 Then
                            If Not IsDBNull(rs2.Fields("Para3").Value) Then
                                para3 = rs2.Fields("Para3").Value
                                masterrec(selqty) = para3
                            End If
                            selqty = selqty + 1
                        End If
                        If fp4 Then
                            If Not IsDBNull(rs2.Fields("Para4").Value) Then
                                para4 = rs2.Fields("Para4").Value
                                masterrec(selqty) = para4
                            End If
                            selqty = selqty + 1
                        End If

                        If fp5 Then
                            If Not IsDBNull(rs2.Fields("Para5").Value) Then
                                para5 = rs2.Fields("Para5").Value
                                masterrec(selqty) = para5
                            End If
                            selqty = selqty + 1
                        End If
                    End If
                    ' For each block, the ordered cell is left blank, the adjusted quantity is
                    ' shown and added to the footer, and the reduced running balance goes in the
                    ' pending cell. Pending cells are not totalled.
                    If ReportFilters(8) = "All" Then
                        masterrec(selqty) = ""
                        selqty = selqty + 1
                        masterrec(selqty) = FormatDecimal(rs2.Fields("tmqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                            Throw_Total_Footer(selqty) = 0
                        End If
                        Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs2.Fields("tmqty1").Value), 2)
                        selqty = selqty + 1
                        ' The balance falls with each adjustment in date order. For example, 100
                        ' ordered with adjustments of 30 and then 50 shows pending 70 and then 20.
                        cgvchmqty = cgvchmqty - rs2.Fields("tmqty1").Value
                        masterrec(selqty) = FormatDecimal(cgvchmqty, 2)
                        selqty = selqty + 1
                        If ReportFilters(9) = "Y" Then
                            masterrec(selqty) = FormatDecimal(rs2.Fields("amt").Value / rs2.Fields("tmqty1").Value, 2)
                            selqty = selqty + 1
                        End If
                        masterrec(selqty) = ""
                        selqty = selqty + 1
                        masterrec(selqty) = FormatDecimal(rs2.Fields("taqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                            Throw_Total_Footer(selqty) = 0
                        End If
                        Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs2.Fields("taqty1").Value), 2)
                        selqty = selqty + 1
                        cgvchaqty = cgvchaqty - rs2.Fields("taqty1").Value
                        masterrec(selqty) = FormatDecimal(cgvchaqty, 2)
                        selqty = selqty + 1
                        If ReportFilters(9) = "Y" Then
                            masterrec(selqty) = FormatDecimal(rs2.Fields("amt").Value / rs2.Fields("taqty1").Value, 2)
                            selqty = selqty + 1
                        End If
                        masterrec(selqty) = ""
                        selqty = selqty + 1
                        masterrec(selqty) = FormatDecimal(rs2.Fields("tsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                            Throw_Total_Footer(selqty) = 0
                        End If
                        Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs2.Fields("tsqty1").Value), 2)
                        selqty = selqty + 1
                        cgvchsqty = cgvchsqty - rs2.Fields("tsqty1").Value
                        masterrec(selqty) = FormatDecimal(cgvchsqty, 2)
                        selqty = selqty + 1
                        ' The amount for an adjustment row is the order's rate times the main
                        ' quantity still pending. For example, a rate of 10 with 70 pending gives
                        ' 700.
                        amt1 = prate * cgvchmqty
                        If ReportFilters(9) = "Y" Then
                            masterrec(selqty) = FormatDecimal(rs2.Fields("amt").Value / rs2.Fields("tsqty1").Value, 2)
                            selqty = selqty + 1
                        End If
                    Else
                        masterrec(selqty) = ""
                        selqty = selqty + 1
                        masterrec(selqty) = FormatDecimal(rs2.Fields("tqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                            Throw_Total_Footer(selqty) = 0
                        End If
                        Throw_Total_Footer(selqty) = FormatDecimal(CDbl(Throw_Total_Footer(selqty)) + CDbl(rs2.Fields("tqty1").Value), 2)
                        selqty = selqty + 1
                        cgvchqty = cgvchqty - rs2.Fields("tqty1").Value
                        masterrec(selqty) = FormatDecimal(cgvchqty, 2)
                        selqty = selqty + 1
                        ' In single-unit mode the pending value uses the single running balance,
                        ' at the same order rate.
                        amt1 = prate * cgvchqty
                    End If
                    ' The Price cell here is this adjustment's own amount divided by its main
                    ' quantity (or its tqty1). The Amount cell is the unsigned pending value, and
                    ' that value is also added to the Amount footer.
                    If ReportFilters(9) = "Y" Then
                        masterrec(selqty) = FormatDecimal(rs2.Fields("amt").Value / rs2.Fields(If(ReportFilters(8) = "All", "tmqty1", "tqty1")).Value, 2)
                        selqty = selqty + 1
                        If amt1 < 0 Then
                            masterrec(selqty) = FormatDecimal(amt1 * -1, 2)
                            If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                                Throw_Total_Footer(selqty) = 0
                            End If
                            Throw_Total_Footer(selqty) = FormatDecimal(Throw_Total_Footer(selqty) + (amt1 * -1), 2)
                            selqty = selqty + 1
                        Else
                            masterrec(selqty) = FormatDecimal(amt1, 2)
                            If Len(Trim(Throw_Total_Footer(selqty))) = 0 Then
                                Throw_Total_Footer(selqty) = 0
                            End If
                            Throw_Total_Footer(selqty) = FormatDecimal(Throw_Total_Footer(selqty) + amt1, 2)
                            selqty = selqty + 1
                        End If
                    End If
                    ' A new ListViewItem is created for each adjustment row, tagged in the same
                    ' vchcode;series;vchtype; format as the order rows.
                    lvi = New System.Windows.Forms.ListViewItem(masterrec)
                    lvi.Tag = rs2.Fields("vchcode").Value & ";" & rs2.Fields("series").Value & ";" & rs2.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvi)
                    rs2.MoveNext()
                End While
                ' The adjustment recordset is closed before moving to the next order, so only one
                ' inner recordset is open at a time.
                rs2.Close()
                rs.MoveNext()

            End While
            rs.Close()
        End If

        ' These lines run on both paths. Setting reportAbort to True marks the load as finished,
        ' and the progress bar is hidden.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
