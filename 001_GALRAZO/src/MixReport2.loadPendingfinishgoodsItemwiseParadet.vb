' Builds a ListView report of finished-goods orders and their adjustments for one party, job id
' and item, filtered by a date window, a record type and up to five parameter values. One SQL
' string joins two selects with union all. The first gives method-1 rows with each voucher's
' ordered quantity. The second gives method-2 rows with each voucher's adjusted quantity plus the
' item's total ordered quantity. The result is ordered by date, job id and method, and the loop
' turns each row into list columns. Every filter comes from ReportFilters by fixed index, and
' Throw_Total_Footer gathers column totals under the same index as the list column. A running
' pending balance is carried in local variables across all adjustment rows, so the displayed
' pending values depend on that row order.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the from and
    ''' to dates, 5 "Due" to filter on due date (anything else filters on voucher date), 6 the unit
    ''' mode "All", "Main", "Alternate" or "Sub", 7 the record type (read with Val), and 8 to 12 the
    ''' names for parameters 1 to 5, where an empty string means no filter on that parameter.
    ''' Labels, the footer array and ReportReload are changed in place for the caller.
    ''' </summary>
    Sub loadPendingfinishgoodsItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based counter of rows read, used only to drive the progress bar.
        Dim ReportRowIndex As Integer

        ' When refresh is ticked and a load has already happened, no query runs: the call only
        ' raises the stop flags and hides the progress bar. Any other call rebuilds the list and
        ' sets ReportReload, so the next call with refresh ticked takes this short path.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before the method continues to the
            ' shared ending.
            Application.DoEvents()

        Else

            ReportReload = True

            Dim VchType As String
            ' This comma list is pasted inside "in(...)" clauses, so it must stay a plain list of
            ' numbers with no quotes. It limits the method-1 rows and the item-wide order totals.
            VchType = "11,4"

            LableHading.Text = "Pending Finished Goods Item wise Parameters details"
            ' Columns are removed as well as items, because the number of columns differs between
            ' the "All" layout and the single-unit layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The loop below treats a blank footer slot as zero and then adds to it, so the totals
            ' are only right if the slots start blank or zero for each load.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim udtItmGrp As MasterConfig.udtMasterItemGrp
            ' The item's group settings are read once. Their ParameterConfigType later decides
            ' whether parameter names are resolved globally or within the item's own parameter
            ' group.
            udtItmGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))
            ' These five columns always take MList(0) to MList(4): job id, voucher date, due date,
            ' voucher type short name and party name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

            ' In "All" mode the columns are three groups of unit, ordered, adjusted and pending
            ' quantity: main is 5-8, alternate 9-12 and sub 13-16. Otherwise one group takes
            ' columns 5-8. The loop writes MList and the footer totals by these same indexes.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
            End If


            ' Shows the names looked up for filters 8 to 12 so the printed header records which
            ' parameter values were applied.
            Lbl_Header3.Text = "Para 1 : " + MasterData.MasterParameterCode2Name(ReportFilters(8)) + ",Para 2 : " + MasterData.MasterParameterCode2Name(ReportFilters(9)) + ",Para 3 : " + MasterData.MasterParameterCode2Name(ReportFilters(10)) + ",Para 4 : " + MasterData.MasterParameterCode2Name(ReportFilters(11)) + ",Para 5 : " + MasterData.MasterParameterCode2Name(ReportFilters(12))

            ' The company's own date format is used when the company is set to the financial date
            ' type. Otherwise a fixed day-month-year format is used, as the loop does for each
            ' row.
            If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                Lbl_Header2.Text = "From : " + FormatCompanyDate(CDate(ReportFilters(3))) + " To : " + FormatCompanyDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(4)), "dd-MM-yyyy")

            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)


            Dim TMPTRANExists As String
            ' This text is appended inside every correlated subquery. It restricts the inner rows
            ' (alias ip) to the date window and to the same five parameter values as the outer
            ' row. For example, an outer row with par1 'A' only sums inner rows whose par1 is also
            ' 'A' and whose date falls between the two filter dates.
            If ReportFilters(5) = "Due" Then
                TMPTRANExists = " and ip.duedated>=" + ConvertDateToStr(CDate(ReportFilters(3)), 0, False) + " and ip.duedated<=" + ConvertDateToStr(CDate(ReportFilters(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
            Else
                TMPTRANExists = " and ip.dated>=" + ConvertDateToStr(CDate(ReportFilters(3)), 0, False) + " and ip.dated<=" + ConvertDateToStr(CDate(ReportFilters(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
            End If

            ' Holds one list row. Index 0 becomes the item text and the rest become subitems. The
            ' "All" layout fills indexes 0 to 16.
            Dim MList(40) As String
            Dim i1 As Integer
            Dim ParaCode As Integer
            Dim Sql As String
            ' In "All" mode pmqty, paqty and psqty are the running pending balances for main,
            ' alternate and sub units. The paired *1 variables are scratch values for the next
            ' balance.
            Dim pmqty As Double
            Dim pmqty1 As Double
            Dim paqty As Double
            Dim paqty1 As Double
            Dim psqty As Double
            Dim psqty1 As Double
            ' These variables are used differently by mode. In "All" mode mqty, aqty and sqty are
            ' first-row flags, and mqty1, aqty1 and sqty1 receive the item-wide order totals. In
            ' single-unit mode mqty is the running balance, mqty1 is its first-row flag and qty1
            ' receives the total.
            Dim mqty As Double
            Dim mqty1 As Double
            Dim mqty2 As Double
            Dim aqty As Double
            Dim aqty1 As Double
            Dim sqty As Double
            Dim sqty1 As Double
            Dim qty1 As Double

            ' Collects the parameter conditions. It is filled before the first select's group by
            ' and is still in use when the second select is built.
            Dim TMPPStockQRY As String

            TMPPStockQRY = ""

            Dim IGCode As Long
            ' First half of the union: order rows. Its columns must match the second select in
            ' number and order, because union all pairs columns by position, not by name.
            Sql = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype," & _
                    "(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            Sql = Sql + "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"

            If ReportFilters(6) = "All" Then
                Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                ' This total is limited by item, voucher, vchtype, rectype, method, date window
                ' and parameters, so each order row shows its own voucher's quantity.
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                ' The zero columns stand in for the total and per-voucher columns that only the
                ' adjustment half computes, so both halves line up.
                Sql = Sql + TMPTRANExists + ") as mqty1,0 as tlmqty1,0 as pmqty1,"

                ' Column v1 of the item's master1 row (master type 6) is used as a master1 code,
                ' and that row's name is shown as the main unit. The alternate and sub units use
                ' v4 and v8 the same way.
                Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as munit, "


                Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as aqty1,0 as tlaqty1,0 as paqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as aunit, "

                Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as sqty1,0 as tlsqty1,0 as psqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as sunit "

            ElseIf ReportFilters(6) = "Main" Then

                ' The three single-unit modes share the column names qty1, tlqty1, pqty1 and unit,
                ' so the loop reads the same fields whichever mode is chosen. Only the summed
                ' column (v1, v2 or v3) and the unit source change.
                Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as qty1,0 as tlqty1,0 as pqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(6) = "Alternate" Then


                Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as qty1,0 as tlqty1,0 as pqty1,"


                Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as unit "

            ElseIf ReportFilters(6) = "Sub" Then

                Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as qty1,0 as tlqty1,0 as pqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as unit "
            End If


            ' Outer filter for order rows: method 1, the chosen record type, the VchType list and
            ' the date window on either due date or voucher date.
            If ReportFilters(5) = "Due" Then
                Sql = Sql + "  from trackfinishgoods where  method=1 and rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and vchtype in(" & VchType & ")  and duedated>="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(3)), 0, False) + "  and duedated<="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(4)), 0, False) + ""
            Else
                Sql = Sql + "  from trackfinishgoods where  method=1 and rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and vchtype in(" & VchType & ")  and dated>="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(3)), 0, False) + "  and dated<="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(4)), 0, False) + ""
            End If


            ' Item and party names are turned into codes with master types 6 and 2. The job id is
            ' quoted, with each single quote doubled so it stays one SQL literal. For example, A'1
            ' becomes 'A''1'.
            Sql = Sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            Sql = Sql & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            Sql = Sql & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and rectype = " & Val(ReportFilters(7)) & ""

            ' Group setting 0 resolves parameter names with group -1. Any other setting resolves
            ' them within the item's parameter group (the IGCode branch).
            If udtItmGrp.ParameterConfigType = 0 Then

                If ReportFilters(8) <> "" Then

                    ' The second argument is the parameter slot, from 1 to 5. A returned code of 0
                    ' makes the column compare with the typed text. Any other code makes it
                    ' compare with the "@#@#@#" prefix followed by the code. For example, a code
                    ' of 12 gives par1 = '@#@#@#12'.
                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(9) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(10) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

            Else

                ' This is the same group code that udtItmGrp was loaded from, recomputed from the
                ' item name.
                IGCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))

                If ReportFilters(8) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(9) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(10) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

            End If

            ' The group by merges tracking rows that share voucher, dates, job, party and
            ' parameters into one report row. The correlated sums are computed per outer row and
            ' are not reduced by the grouping.
            Sql = Sql + TMPPStockQRY & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype"

            ' Union all keeps every row from both halves, so an order and its adjustments appear
            ' as separate lines.
            Sql = Sql + " union all "

            Sql = Sql + " select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype," & _
                  "(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            Sql = Sql + "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"


            If ReportFilters(6) = "All" Then
                ' Second half: adjustment rows. Each voucher's method-2 quantity inside the date
                ' window is returned with its sign flipped by "*-1".
                Sql = Sql + " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=2 "
                Sql = Sql + TMPTRANExists + ") as mqty1,"


                ' This has no voucher restriction, so it is the total method-1 quantity for the
                ' item across all order vouchers in the window that share the outer row's
                ' parameters. The loop uses it to start the running pending balance.
                Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as tlmqty1,"

                ' This per-voucher sum covers every method and voucher type with no date window or
                ' parameter match, because TMPTRANExists is not appended here.
                Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 ) as pmqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as munit, "


                Sql = Sql + " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=2 "
                Sql = Sql + TMPTRANExists + ") as aqty1,"

                Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as tlaqty1,"

                Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 ) as paqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as aunit, "


                Sql = Sql + " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=2 "
                Sql = Sql + TMPTRANExists + ") as sqty1,"

                Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as tlsqty1,"

                Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 ) as psqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as sunit "

            ElseIf ReportFilters(6) = "Main" Then

                ' Same three sums as the "All" branch, for the main quantity column v1 only, using
                ' the shared single-unit names.
                Sql = Sql + " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=2 "
                Sql = Sql + TMPTRANExists + ") as qty1,"

                Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as tlqty1,"

                Sql = Sql + " (select sum(v1) from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 ) as pqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as unit "

            ElseIf ReportFilters(6) = "Alternate" Then

                Sql = Sql + " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=2 "
                Sql = Sql + TMPTRANExists + ") as qty1,"

                Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as tlqty1,"

                Sql = Sql + " (select sum(v2) from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 ) as pqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as unit "

            ElseIf ReportFilters(6) = "Sub" Then

                Sql = Sql + " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 " & " and ip.method=2 "
                Sql = Sql + TMPTRANExists + ") as qty1,"

                Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & VchType & ") " & " and ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode " & " and ip.vchtype<>0 " & " and ip.method=1 "
                Sql = Sql + TMPTRANExists + ") as tlqty1,"

                Sql = Sql + " (select sum(v3) from trackfinishgoods as ip where ip.rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode " & " and ip.vchtype<>0 ) as pqty1,"

                Sql = Sql + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode " & " and m.mastertype=6))as unit "

            End If

            ' Unlike the first select, adjustment rows are not limited to the VchType list here.
            ' Method, record type, dates, item, party, job id and parameters are the only filters.
            If ReportFilters(5) = "Due" Then
                Sql = Sql + "  from trackfinishgoods where method=2 and rectype = "
                Sql = Sql & Val(ReportFilters(7)) & "  and duedated>="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(3)), 0, False) + "  and duedated<="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(4)), 0, False) + ""
            Else
                Sql = Sql + "  from trackfinishgoods where method=2 and rectype = "
                Sql = Sql & Val(ReportFilters(7)) & " and dated>="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(3)), 0, False) + "  and dated<="
                Sql = Sql + ConvertDateToStr(CDate(ReportFilters(4)), 0, False) + ""
            End If


            ' Item, party, job id and record type are filtered the same way as in the order half,
            ' so both halves describe the same order.
            Sql = Sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            Sql = Sql & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            Sql = Sql & " and jobid = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and rectype = " & Val(ReportFilters(7)) & ""


            ' TMPPStockQRY still holds the conditions built for the first select. This block
            ' appends the same conditions again, so the second select carries each parameter
            ' condition twice. Because they are joined with "and", the rows returned are the same.
            If udtItmGrp.ParameterConfigType = 0 Then

                If ReportFilters(8) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(9) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(10) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, -1)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

            Else

                IGCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))

                If ReportFilters(8) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(8), 1, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '" & Replace(CStr(ReportFilters(8)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par1 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(9) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(9), 2, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par2 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(10) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 3, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '" & Replace(CStr(ReportFilters(10)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par3 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 4, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par4 = '@#@#@#" & ParaCode & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then

                    ParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 5, 0, IGCode)
                    If ParaCode = 0 Then
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '" & Replace(CStr(ReportFilters(12)), "'", "''") & "'"
                    Else
                        TMPPStockQRY = TMPPStockQRY & " and par5 = '@#@#@#" & ParaCode & "'"
                    End If
                End If


            End If


            ' Sorting by method within each date and job id puts an order row ahead of the
            ' adjustments dated the same day. The running pending balance below follows exactly
            ' this row order.
            Sql = Sql + TMPPStockQRY & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype order by dated,jobid,method"

            ' The flags and balances are reset once per load, not per job id or date. So the
            ' pending balance keeps running across every adjustment row in the result.
            mqty = 0 : mqty1 = 0 : mqty2 = 0 : aqty = 0 : aqty1 = 0 : sqty = 0 : sqty1 = 0
            Dim rsSaleVch As New ADODB.Recordset
            ' The whole union runs as one query. Every column used below (method, jobid, the
            ' quantity fields and the unit names) must exist in the select list for the chosen
            ' unit mode.
            rsSaleVch = QueryExecutor.RunSqlQueryReturn(Sql, 1)

            ReportRowIndex = 1

            ' Each pass builds one list row from the current record, then moves to the next
            ' record.
            Do While rsSaleVch.EOF = False

                ' The stop flag is checked once per row. When it is set, the loop leaves early and
                ' keeps the rows already added.
                If AppGlobals.reportAbort = True Then Exit Do
                ' The percentage is computed before the counter moves. With 4 records, the third
                ' row sets 3 / 4 * 100 = 75.
                PrgressBar.Value = ReportRowIndex / rsSaleVch.RecordCount * 100
                ReportRowIndex = ReportRowIndex + 1
                ' MList is reused for every row, so each entry is blanked first. Otherwise an
                ' empty cell would show the previous row's value.
                MList(0) = "" : MList(1) = "" : MList(2) = "" : MList(3) = "" : MList(4) = "" : MList(5) = "" : MList(6) = "" : MList(7) = "" : MList(8) = ""
                MList(9) = "" : MList(10) = "" : MList(11) = "" : MList(12) = "" : MList(13) = "" : MList(14) = "" : MList(15) = "" : MList(16) = "" : MList(17) = ""
                MList(18) = "" : MList(19) = "" : MList(20) = "" : MList(21) = "" : MList(22) = "" : MList(23) = "" : MList(24) = "" : MList(25) = "" : MList(26) = ""
                MList(27) = "" : MList(28) = "" : MList(29) = "" : MList(30) = "" : MList(31) = "" : MList(32) = "" : MList(33) = "" : MList(34) = "" : MList(35) = ""
                MList(36) = "" : MList(37) = ""



                ' i1 is the index of the next column to fill, and it starts at column 0 for every
                ' row.
                i1 = 0

                ' Method 1 marks an order row. Such a row fills only the ordered columns and
                ' leaves the adjusted and pending columns blank.
                If rsSaleVch.Fields("method").Value = 1 Then

                    MList(i1) = rsSaleVch.Fields("jobid").Value
                    i1 = i1 + 1
                    If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                        MList(i1) = FormatCompanyDate(CDate(rsSaleVch.Fields("dated").Value))
                    Else
                        MList(i1) = Format(rsSaleVch.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    i1 = i1 + 1
                    If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                        MList(i1) = FormatCompanyDate(CDate(rsSaleVch.Fields("duedated").Value))
                    Else
                        MList(i1) = Format(rsSaleVch.Fields("duedated").Value, "dd-MM-yyyy")
                    End If

                    i1 = i1 + 1
                    ' The voucher type number from the row is shown by its short name.
                    MList(i1) = MasterData.Vchtype2ShortName(CLng(rsSaleVch.Fields("vchtype").Value))

                    i1 = i1 + 1
                    MList(i1) = rsSaleVch.Fields("pname").Value

                    i1 = i1 + 1
                    If ReportFilters(6) = "All" Then

                        ' A null unit name leaves the cell blank, which the clearing above already
                        ' set.
                        If Not IsDBNull(rsSaleVch.Fields("munit").Value) Then MList(i1) = rsSaleVch.Fields("munit").Value
                        i1 = i1 + 1
                        ' The ordered quantity goes in column 6 and is added to footer slot 6. A
                        ' blank slot is set to 0 first so CDbl does not fail on an empty string.
                        ' For example, a blank slot plus 12.5 becomes 12.5.
                        MList(i1) = roundOff(rsSaleVch.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("mqty1").Value), 2)


                        ' Order rows leave the adjusted and pending cells of each unit group
                        ' empty.
                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1

                        If Not IsDBNull(rsSaleVch.Fields("aunit").Value) Then MList(i1) = rsSaleVch.Fields("aunit").Value

                        i1 = i1 + 1
                        MList(i1) = roundOff(rsSaleVch.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("aqty1").Value), 2)


                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1

                        If Not IsDBNull(rsSaleVch.Fields("sunit").Value) Then MList(i1) = rsSaleVch.Fields("sunit").Value
                        i1 = i1 + 1
                        MList(i1) = roundOff(rsSaleVch.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("sqty1").Value), 2)

                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1
                        MList(i1) = ""

                        i1 = i1 + 1


                    Else

                        ' In single-unit mode the group sits in columns 5-8, and the ordered
                        ' quantity is added to footer slot 6.
                        If Not IsDBNull(rsSaleVch.Fields("unit").Value) Then MList(i1) = rsSaleVch.Fields("unit").Value
                        i1 = i1 + 1
                        MList(i1) = roundOff(rsSaleVch.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                        Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("qty1").Value), 2)

                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1

                    End If
                    Dim item As ListViewItem

                    ' The first entry becomes the row text and the others become subitems. Entries
                    ' beyond the columns added above are not shown.
                    item = New ListViewItem(MList)
                    ' Tag keeps voucher code, series and voucher type, each ended by ";", for code
                    ' that acts on the selected row.
                    item.Tag = rsSaleVch.Fields("vchcode").Value & ";" & rsSaleVch.Fields("series").Value & ";" & rsSaleVch.Fields("vchtype").Value & ";"
                    MastList.Items.Add(item)

                Else

                    ' An adjustment row (method 2) fills the adjusted and pending columns and
                    ' leaves ordered quantity blank.
                    MList(i1) = rsSaleVch.Fields("jobid").Value

                    i1 = i1 + 1
                    If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                        MList(i1) = FormatCompanyDate(CDate(rsSaleVch.Fields("dated").Value))
                    Else
                        MList(i1) = Format(rsSaleVch.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    i1 = i1 + 1
                    If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                        MList(i1) = FormatCompanyDate(CDate(rsSaleVch.Fields("duedated").Value))
                    Else
                        MList(i1) = Format(rsSaleVch.Fields("duedated").Value, "dd-MM-yyyy")
                    End If


                    i1 = i1 + 1
                    MList(i1) = MasterData.Vchtype2ShortName(CLng(rsSaleVch.Fields("vchtype").Value))

                    i1 = i1 + 1
                    MList(i1) = rsSaleVch.Fields("pname").Value

                    i1 = i1 + 1
                    If ReportFilters(6) = "All" Then

                        If Not IsDBNull(rsSaleVch.Fields("munit").Value) Then MList(i1) = rsSaleVch.Fields("munit").Value
                        i1 = i1 + 1

                        ' Ordered quantity stays blank on adjustment rows, so the footer for this
                        ' column sums order rows only.
                        MList(i1) = ""

                        i1 = i1 + 1
                        ' Either branch shows the absolute value and adds it to the footer. For
                        ' example, -30 and 30 both display 30 and add 30 to footer slot 7.
                        If rsSaleVch.Fields("mqty1").Value < 0 Then
                            MList(i1) = roundOff(rsSaleVch.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("mqty1").Value * -1), 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(rsSaleVch.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("mqty1").Value), 2)
                            i1 = i1 + 1
                        End If

                        ' The item-wide order total is read on every row, but it is only used
                        ' while the first-row flag is still 0.
                        If IsDBNull(rsSaleVch.Fields("tlmqty1").Value) Then
                            mqty1 = 0
                        Else
                            mqty1 = rsSaleVch.Fields("tlmqty1").Value
                        End If
                        ' The field value is negated in the recordset itself, so the lines below
                        ' subtract the quantity the query returned. For example, tlmqty1 100 and
                        ' mqty1 30 give pmqty 100 - 30 = 70.
                        rsSaleVch.Fields("mqty1").Value = rsSaleVch.Fields("mqty1").Value * -1
                        ' The first adjustment row seeds the balance from the order total. Later
                        ' rows subtract from the previous balance. Continuing the example, a
                        ' second row with mqty1 20 gives pmqty 70 - 20 = 50.
                        If mqty = 0 Then
                            pmqty = mqty1 + rsSaleVch.Fields("mqty1").Value
                            mqty = 1
                        Else
                            pmqty1 = pmqty + rsSaleVch.Fields("mqty1").Value
                            pmqty = pmqty1
                        End If

                        ' Only the displayed pending value is made positive. pmqty keeps its sign
                        ' for the next row.
                        If pmqty < 0 Then
                            MList(i1) = roundOff(pmqty * -1, 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(pmqty, 2)
                            i1 = i1 + 1
                        End If


                        ' The alternate group repeats the main group's steps in columns 9-12,
                        ' using aqty1, tlaqty1, the aqty flag and the paqty balance.
                        If Not IsDBNull(rsSaleVch.Fields("aunit").Value) Then MList(i1) = rsSaleVch.Fields("aunit").Value
                        i1 = i1 + 1

                        MList(i1) = ""

                        i1 = i1 + 1
                        ' The absolute adjusted quantity is shown and added to footer slot 11.
                        If rsSaleVch.Fields("aqty1").Value < 0 Then
                            MList(i1) = roundOff(rsSaleVch.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("aqty1").Value * -1), 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(rsSaleVch.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("aqty1").Value), 2)
                            i1 = i1 + 1
                        End If


                        If IsDBNull(rsSaleVch.Fields("tlaqty1").Value) Then
                            aqty1 = 0
                        Else
                            aqty1 = rsSaleVch.Fields("tlaqty1").Value
                        End If

                        ' Same sign flip as the main column. For example, tlaqty1 40 and aqty1 5
                        ' give paqty 35 on the first row.
                        rsSaleVch.Fields("aqty1").Value = rsSaleVch.Fields("aqty1").Value * -1
                        If aqty = 0 Then
                            paqty = aqty1 + rsSaleVch.Fields("aqty1").Value
                            aqty = 1
                        Else
                            paqty1 = paqty + rsSaleVch.Fields("aqty1").Value
                            paqty = paqty1
                        End If

                        ' Only the displayed value is made positive, and paqty keeps its sign for
                        ' the next row.
                        If paqty < 0 Then
                            MList(i1) = roundOff(paqty * -1, 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(paqty, 2)
                            i1 = i1 + 1
                        End If

                        ' The sub group repeats the same steps in columns 13-16, using sqty1,
                        ' tlsqty1, the sqty flag and the psqty balance.
                        If Not IsDBNull(rsSaleVch.Fields("sunit").Value) Then MList(i1) = rsSaleVch.Fields("sunit").Value
                        i1 = i1 + 1

                        MList(i1) = ""

                        i1 = i1 + 1
                        ' The absolute adjusted quantity is shown and added to footer slot 15.
                        If rsSaleVch.Fields("sqty1").Value < 0 Then
                            MList(i1) = roundOff(rsSaleVch.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("sqty1").Value * -1), 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(rsSaleVch.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("sqty1").Value), 2)
                            i1 = i1 + 1
                        End If

                        If IsDBNull(rsSaleVch.Fields("tlsqty1").Value) Then
                            sqty1 = 0
                        Else
                            sqty1 = rsSaleVch.Fields("tlsqty1").Value
                        End If
                        ' Negating the field makes the balance subtract the query's value, as in
                        ' the main and alternate groups.
                        rsSaleVch.Fields("sqty1").Value = rsSaleVch.Fields("sqty1").Value * -1
                        If sqty = 0 Then
                            psqty = sqty1 + rsSaleVch.Fields("sqty1").Value
                            sqty = 1
                        Else
                            psqty1 = psqty + rsSaleVch.Fields("sqty1").Value
                            psqty = psqty1
                        End If
                        ' Only the displayed value is made positive. psqty keeps its sign for
                        ' the next row.
                        If psqty < 0 Then
                            MList(i1) = roundOff(psqty * -1, 2)
                            i1 = i1 + 1

                        Else
                            MList(i1) = roundOff(psqty, 2)
                            i1 = i1 + 1
                        End If


                    Else


                        ' Single-unit layout: unit in 5, blank ordered quantity in 6, adjusted
                        ' quantity in 7 and pending in 8.
                        If Not IsDBNull(rsSaleVch.Fields("unit").Value) Then MList(i1) = rsSaleVch.Fields("unit").Value
                        i1 = i1 + 1
                        MList(i1) = ""
                        i1 = i1 + 1
                        ' The absolute adjusted quantity is shown and added to footer slot 7.
                        If rsSaleVch.Fields("qty1").Value < 0 Then
                            MList(i1) = roundOff(rsSaleVch.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("qty1").Value * -1), 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(rsSaleVch.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i1))) = 0 Then Throw_Total_Footer(i1) = 0
                            Throw_Total_Footer(i1) = roundOff(CDbl(Throw_Total_Footer(i1)) + CDbl(rsSaleVch.Fields("qty1").Value), 2)
                            i1 = i1 + 1
                        End If


                        ' qty1 receives the item-wide order total, used only to start the balance
                        ' on the first adjustment row.
                        If IsDBNull(rsSaleVch.Fields("tlqty1").Value) Then
                            qty1 = 0
                        Else
                            qty1 = rsSaleVch.Fields("tlqty1").Value
                        End If
                        ' In this mode mqty1 is the first-row flag and mqty is the balance. For
                        ' example, tlqty1 50 and qty1 10 give mqty 40, and a later qty1 of 15
                        ' gives 25.
                        rsSaleVch.Fields("qty1").Value = rsSaleVch.Fields("qty1").Value * -1
                        If mqty1 = 0 Then
                            mqty = qty1 + rsSaleVch.Fields("qty1").Value
                            mqty1 = 1

                        Else
                            mqty2 = mqty + rsSaleVch.Fields("qty1").Value
                            mqty = mqty2
                        End If


                        ' Only the displayed value is made positive. mqty keeps its sign for
                        ' the next row.
                        If mqty < 0 Then
                            MList(i1) = roundOff(mqty * -1, 2)
                            i1 = i1 + 1
                        Else
                            MList(i1) = roundOff(mqty, 2)
                            i1 = i1 + 1
                        End If
                    End If

                    Dim item As ListViewItem

                    ' The adjustment row is added with the same Tag layout as the order rows.
                    item = New ListViewItem(MList)
                    item.Tag = rsSaleVch.Fields("vchcode").Value & ";" & rsSaleVch.Fields("series").Value & ";" & rsSaleVch.Fields("vchtype").Value & ";"
                    MastList.Items.Add(item)
                End If
                ' The next record is fetched. Without this call the loop would never reach EOF.
                rsSaleVch.MoveNext()
            Loop
            ' The recordset is closed only when the loop ends. The early exit on the stop flag
            ' also reaches this line.
            rsSaleVch.Close()

        End If

        ' The view settings are applied on both paths, so the list shows as a grid with full-row
        ' selection even when no rebuild ran.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both paths end by raising these flags and hiding the progress bar, so reportAbort is
        ' left True after every call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
End Class
