' Builds the pending finished-goods report for one party, job and item. It sets the header labels,
' adds list columns for the chosen unit mode, runs one SQL union over trackfinishgoods and fills
' the ListView one row at a time. Order rows (method 1) of voucher types 11 and 4 show ordered
' quantities. Adjustment rows (method 2) show adjusted quantities and a running pending balance
' that starts from the ordered total. Each quantity and amount is also added into the caller's
' footer array at its column's index. The loop stops when AppGlobals.reportAbort is set, and both
' exits set reportAbort and tmpentercnt.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the date
    ''' range, 5 "Due" to filter on due date instead of voucher date, 6 the unit mode (All, Main,
    ''' Alternate or Sub), 7 "Y" for price and amount columns, 8 the record type and 9 to 13 the
    ''' five parameter names. Throw_Total_Footer is indexed like the list columns. This method
    ''' treats a blank footer entry as 0 and adds to it, so totals reflect every row added during
    ''' this call.
    ''' </summary>
    Public Sub loadPendingfinishgoodsOutPartywiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based number of the row being read, used only to work out the progress bar value.
        Dim gRsTmpAdoCntr As Integer
        ' Comma list pasted into the SQL in(...) tests. It decides which voucher types supply
        ' order rows and the ordered totals that adjustment rows are measured against.
        Dim Vch_Jobbing As String
        ' When the refresh box is ticked and an earlier call has already set ReportReload, the
        ' list built by that call is kept and only the end-of-load state below is applied. The
        ' first call, or any call with the box clear, rebuilds the report.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
        Else
            ' Set before any work is done, so the next call with the refresh box ticked takes the
            ' keep branch even if this build is stopped early through reportAbort.
            ReportReload = True
            Vch_Jobbing = "11,4"
            ' Round-trips the record type through CLng so that the text pasted into the SQL is a
            ' plain integer, e.g. " 3" becomes "3". Text that is not numeric throws here, before
            ' any query is built.
            ReportFilters(8) = CStr(CLng(ReportFilters(8)))
            LableHading.Text = "Pending FG Out (Party Wise)"
            ' Items and columns are both cleared because the column set depends on this call's
            ' unit mode and price flag, and rows from an earlier layout would no longer line up.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header labels and the footer array go to LoadHeader_Footer before any row is
            ' added. Header2, Header3 and Header4 are overwritten further down, so those three
            ' show this report's own text whatever that call puts in them.
            Call LoadHeader_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call LoadHeader_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim configParaStatus As MasterConfig.udtMasterItemGrp
            ' The item name is resolved with master type 6, the same type the unit subqueries
            ' require. Its parameter group config decides, further down, whether parameter names
            ' are resolved globally (ParameterConfigType 0) or within the item's group.
            configParaStatus = gobjMasterConfig.LoadItemGrpMaster(gobjMasterService.MasterCode2ParGrpCode(gobjMasterService.MasterName2Code(ReportFilters(2), 6, 0)))
            ' Columns are added in the same order the loop fills Throw_Values. For All with prices
            ' the indices run 0 to 20: five common columns, then unit, ordered, adjusted, pending
            ' and price for main, alternate and sub, then one amount. Any change here must be
            ' matched in both row branches and in the footer indices.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' The All layout repeats the unit group three times. Any other mode value gets one
            ' group, filled from the qty1 and unit fields of the query.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Price follows each unit group's pending column, but Amount appears only once, at
                ' the end after the sub-unit price, and holds the main-unit value.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The parameter codes in filters 9 to 13 are shown by name. The same five filters also
            ' narrow both halves of the query further down.
            Lbl_Header3.Text = "Para 1 : " & gobjMasterService.MasterParameterCode2Name(ReportFilters(9)) & _
          ",Para 2 : " & gobjMasterService.MasterParameterCode2Name(ReportFilters(10)) & _
      ",Para 3 : " & gobjMasterService.MasterParameterCode2Name(ReportFilters(11)) & _
      ",Para 4 : " & gobjMasterService.MasterParameterCode2Name(ReportFilters(12)) & _
      ",Para 5 : " & gobjMasterService.MasterParameterCode2Name(ReportFilters(13))
            ' Companies with the FY date type format dates through gobjInitMain; all others get
            ' day-month-year text. Each row's dates follow the same choice.
            If AppGlobals.Comp_CompanyDateType = gCnst_CompanyDateType_FY Then
                Lbl_Header2.Text = "From : " & gobjInitMain(CDate(ReportFilters(3))) & _
                                    " To : " & gobjInitMain(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & _
                                    " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            ' Row buffer of 41 strings, of which at most 21 (indices 0 to 20) are filled for the
            ' widest layout. Cells beyond the added columns are not displayed in details view.
            Dim Throw_Values(40) As String
            Dim Item_Id As Long
            Dim Jobbing_Party_Rate As Long
            Dim rtag As Integer
            Item_Id = -1
            ' Collects the parameter conditions that are appended to the WHERE clause of each half
            ' of the union.
            Dim includeparaCon As String = ""
            Dim dttypedecesion As String
            ' dttypedecesion goes inside every correlated subquery. It keeps summed rows within
            ' the report's date range on the same date field as the outer filter, and to rows
            ' whose par1 to par5 equal the outer row's, so each sum covers one parameter
            ' combination only.
            If ReportFilters(5) = "Due" Then
                dttypedecesion = " and ip.duedated>=" & AppGlobals.SaveDate(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & AppGlobals.SaveDate(CDate(ReportFilters(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
            Else
                dttypedecesion = " and ip.dated>=" & AppGlobals.SaveDate(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & AppGlobals.SaveDate(CDate(ReportFilters(4)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
            End If
            ' The first half selects order rows. The series comes from tran1 and the item and
            ' party names from master1, each looked up by code. The series is used later in each
            ' list item's tag.
            Dim OpeningStockQuery1 As String = "select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            ' All returns three quantity sets with m, a and s prefixes; the other modes return one
            ' set named qty1, tlqty1 and pqty1, so the loop reads different field names per mode.
            ' The tl and p columns are fixed at 0 in this half and carry values only in the
            ' adjustment half.
            If ReportFilters(6) = "All" Then
                ' The order-side sums are matched on item, ip.vchcode, party and job, so each order
                ' row shows the quantity of its own voucher with the same parameters.
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name takes two lookups. The item's master1 row (mastertype 6) holds a
                ' unit code in v1, v4 or v8 for main, alternate and sub, and that code is then
                ' looked up in master1 for its name.
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt sums v10 under the same matching rules. The loop uses its absolute value on
            ' order rows for price and amount. tlamt is fixed at 0 here to keep the union's column
            ' count equal.
            OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.vchcode=trackfinishgoods.vchcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as amt,0 as tlamt"
            ' The outer filter uses the same date field as dttypedecesion, so an order row and the
            ' sums beside it are bounded by one range.
            If ReportFilters(5) = "Due" Then
                OpeningStockQuery1 = OpeningStockQuery1 & "  from trackfinishgoods where  method=1 and rectype = " & ReportFilters(8) & "  and vchtype in(" & Vch_Jobbing & ")  and duedated>=" & AppGlobals.SaveDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & AppGlobals.SaveDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                OpeningStockQuery1 = OpeningStockQuery1 & "  from trackfinishgoods where  method=1 and rectype = " & ReportFilters(8) & "  and vchtype in(" & Vch_Jobbing & ")  and dated>=" & AppGlobals.SaveDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & AppGlobals.SaveDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item and party names are resolved to codes with master types 6 and 2. The job id is
            ' wrapped in single quotes with any quote inside doubled, e.g. A'1 becomes A''1, so it
            ' stays one SQL string literal.
            OpeningStockQuery1 = OpeningStockQuery1 & " and itemcode = " & gobjMasterService.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            OpeningStockQuery1 = OpeningStockQuery1 & " and partycode = " & gobjMasterService.MasterName2Code(ReportFilters(0), 2, 0) & ""
            OpeningStockQuery1 = OpeningStockQuery1 & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and rectype = " & ReportFilters(8) & ""
            Dim mastCode As Integer
            Dim paracode As Long
            Dim configParaGrpCode As Long
            ' Each parameter filter that is not blank becomes an exact match on its column. When
            ' the name resolves to a non-zero code, the stored value is matched as the text
            ' '@#@#@#' followed by that code. When it resolves to 0, the typed name itself is
            ' matched. Type 0 resolves names with group -1, other types within the item's
            ' parameter group.
            If configParaStatus.ParameterConfigType = 0 Then
                If ReportFilters(9) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(9), 1, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par1 = '" & Replace(ReportFilters(9), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par1 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(10), 2, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par2 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par2 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(11), 3, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par3 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par3 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(12), 4, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par4 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par4 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(13), 5, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par5 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par5 = '@#@#@#" & mastCode & "'"
                    End If
                End If
            Else
                ' Repeats the item-to-group lookup used for configParaStatus, giving the group
                ' code in which the five parameter names are resolved.
                configParaGrpCode = gobjMasterService.MasterCode2ParGrpCode(gobjMasterService.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(9) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(9), 1, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par1 = '" & Replace(ReportFilters(9), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par1 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(10), 2, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par2 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par2 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(11), 3, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par3 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par3 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(12), 4, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par4 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par4 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(13), 5, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par5 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par5 = '@#@#@#" & mastCode & "'"
                    End If
                End If
            End If
            ' Grouping on the row-level columns makes repeated trackfinishgoods rows with the same
            ' voucher, job, dates and parameters into one report row. The subqueries already hold
            ' the sums, so nothing further is aggregated here.
            OpeningStockQuery1 = OpeningStockQuery1 & includeparaCon & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchcode,vchtype "
            ' union all keeps every row from both halves. Their columns line up by position, which
            ' is why the order half supplies 0 for the tl and p columns the adjustment half fills.
            OpeningStockQuery1 = OpeningStockQuery1 & " union all "
            ' The second half selects adjustment rows (method 2) for the same item, party, job and
            ' record type, with the same name and series lookups as the first half.
            OpeningStockQuery1 = OpeningStockQuery1 & " select dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
            OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code=trackfinishgoods.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' On adjustment rows the first sum is limited to this voucher and method 2, and
                ' negated. The tl sum is the item's ordered total for this party and job from the
                ' jobbing voucher types. The p sum covers every method on this voucher.
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as mqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlmqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pmqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as aqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlaqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as paqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as aunit, "
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as sqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlsqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as psqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' Main, Alternate and Sub read v1, v2 and v3 with the same three sums as All,
                ' under the single-set names qty1, tlqty1 and pqty1.
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as qty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v1) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as qty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v2) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as qty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v3) from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0 ) as pqty1,"
                OpeningStockQuery1 = OpeningStockQuery1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as unit, "
            End If
            ' On adjustment rows the loop prices the pending balance with tlamt, the ordered v10
            ' total for this item, party and job from the jobbing voucher types.
            OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v10)*-1 from trackfinishgoods as ip where ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode " & dttypedecesion & " and ip.vchcode=trackfinishgoods.vchcode  and ip.vchtype<>0  and ip.method=2) as amt,"
            OpeningStockQuery1 = OpeningStockQuery1 & " (select sum(v10) from trackfinishgoods as ip where ip.vchtype in(" & Vch_Jobbing & ")  and ip.rectype = " & ReportFilters(8) & "  and ip.itemcode=trackfinishgoods.itemcode and ip.partycode=trackfinishgoods.partycode and ip.jobid=trackfinishgoods.jobid " & dttypedecesion & "  and ip.vchtype<>0  and ip.method=1) as tlamt"
            ' Unlike the order half, this filter has no voucher type test, so adjustment rows of
            ' any voucher type inside the date range are taken.
            If ReportFilters(5) = "Due" Then
                OpeningStockQuery1 = OpeningStockQuery1 & "  from trackfinishgoods where method=2 and rectype = " & ReportFilters(8) & "  and duedated>=" & AppGlobals.SaveDate(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & AppGlobals.SaveDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                OpeningStockQuery1 = OpeningStockQuery1 & "  from trackfinishgoods where method=2 and rectype = " & ReportFilters(8) & " and dated>=" & AppGlobals.SaveDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & AppGlobals.SaveDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            OpeningStockQuery1 = OpeningStockQuery1 & " and itemcode = " & gobjMasterService.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            OpeningStockQuery1 = OpeningStockQuery1 & " and partycode = " & gobjMasterService.MasterName2Code(ReportFilters(0), 2, 0) & ""
            OpeningStockQuery1 = OpeningStockQuery1 & " and jobid = '" & Replace(ReportFilters(1), "'", "''") & "' and rectype = " & ReportFilters(8) & ""
            ' includeparaCon still holds the conditions built for the first half, so this block
            ' appends each one a second time. Testing the same condition twice with AND selects
            ' the same rows.
            If configParaStatus.ParameterConfigType = 0 Then
                If ReportFilters(9) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(9), 1, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par1 = '" & Replace(ReportFilters(9), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par1 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(10), 2, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par2 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par2 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(11), 3, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par3 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par3 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(12), 4, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par4 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par4 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(13), 5, 0, -1)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par5 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par5 = '@#@#@#" & mastCode & "'"
                    End If
                End If
            Else
                configParaGrpCode = gobjMasterService.MasterCode2ParGrpCode(gobjMasterService.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(9) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(9), 1, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par1 = '" & Replace(ReportFilters(9), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par1 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(10), 2, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par2 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par2 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(11), 3, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par3 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par3 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(12), 4, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par4 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par4 = '@#@#@#" & mastCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    mastCode = gobjMasterService.MasterParaName2Code(ReportFilters(13), 5, 0, configParaGrpCode)
                    If mastCode = 0 Then
                        includeparaCon = includeparaCon & " and par5 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                    Else
                        includeparaCon = includeparaCon & " and par5 = '@#@#@#" & mastCode & "'"
                    End If
                End If
            End If
            ' Ordering by date, job and method puts an order row ahead of adjustment rows with the
            ' same date and job, and feeds the adjustment rows to the running balances in date
            ' order.
            OpeningStockQuery1 = OpeningStockQuery1 & includeparaCon & " group by dated,jobid,duedated,itemcode,method,partycode,vchcode,par1,par2,par3,par4,par5,vchcode,vchtype order by dated,jobid,method"
            ' Running pending balances: NewVar1Value for single-unit modes, and pri1, sec1 and
            ' pcntr12 for main, alternate and sub under All. NewVar123, cntr1, cntr2 and cntr3
            ' stay 0 until the first adjustment row seeds the matching balance. None is reset
            ' during the loop, so one balance runs across every adjustment row of the report.
            Dim NewVar1Value As Double = 0
            Dim NewVar123 As Double = 0
            Dim Rectype1 As Double = 0
            Dim NewVar1 As Double = 0
            Dim tlamt_dif1 As Double = 0
            Dim amt_dif1 As Double = 0
            Dim pri1 As Double = 0
            Dim cntr1 As Double = 0
            Dim pcntr1 As Double = 0
            Dim NewVar123pri As Double = 0
            Dim sec1 As Double = 0
            Dim cntr2 As Double = 0
            Dim asch1 As Double = 0
            Dim r As Double = 0
            Dim pcntr12 As Double = 0
            Dim cntr3 As Double = 0
            Dim ach1 As Double = 0
            Dim NewVar123sec As Double = 0
            Dim gobjRsAdo As New Recordset
            ' The whole union text runs in one call. RecordCount is read on each row to work out
            ' the progress value.
            gobjRsAdo = gobjConAdo.RunSqlQueryReturn(OpeningStockQuery1, 1)
            gRsTmpAdoCntr = 1
            Do While gobjRsAdo.EOF = False
                ' Checked before each row. If the flag is already True when the loop starts, it
                ' ends before any row is added, so callers must clear reportAbort first for rows
                ' to appear.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Example: with 4 rows the bar shows 25, 50, 75 and 100. The counter starts at 1,
                ' so the last row reaches 100.
                PrgressBar.Value = (gRsTmpAdoCntr / gobjRsAdo.RecordCount) * 100
                gRsTmpAdoCntr = gRsTmpAdoCntr + 1
                ' Blanks the buffer before each row. A DBNull unit name is skipped without writing
                ' anything, so this reset is what keeps the previous row's unit out of that cell.
                Throw_Values(0) = ""
                Throw_Values(1) = ""
                Throw_Values(2) = ""
                Throw_Values(3) = ""
                Throw_Values(4) = ""
                Throw_Values(5) = ""
                Throw_Values(6) = ""
                Throw_Values(7) = ""
                Throw_Values(8) = ""
                Throw_Values(9) = ""
                Throw_Values(10) = ""
                Throw_Values(11) = ""
                Throw_Values(12) = ""
                Throw_Values(13) = ""
                Throw_Values(14) = ""
                Throw_Values(15) = ""
                Throw_Values(16) = ""
                Throw_Values(17) = ""
                Throw_Values(18) = ""
                Throw_Values(19) = ""
                Throw_Values(20) = ""
                Throw_Values(21) = ""
                Throw_Values(22) = ""
                Throw_Values(23) = ""
                Throw_Values(24) = ""
                Throw_Values(25) = ""
                Throw_Values(26) = ""
                Throw_Values(27) = ""
                Throw_Values(28) = ""
                Throw_Values(29) = ""
                Throw_Values(30) = ""
                Throw_Values(31) = ""
                Throw_Values(32) = ""
                Throw_Values(33) = ""
                Throw_Values(34) = ""
                Throw_Values(35) = ""
                Throw_Values(36) = ""
                Throw_Values(37) = ""
                ' cntc is the next column index. Every cell, whether written or left blank,
                ' advances it, so it stays aligned with the columns added above.
                Dim cntc As Integer
                cntc = 0
                ' Order rows fill Ord. Qty and leave Adj. Qty and Pending Qty blank.
                If gobjRsAdo.Fields("method").Value = 1 Then
                    ' amt_dif1 is the absolute ordered amount, or 0 when there is no v10 sum, e.g.
                    ' -250 becomes 250.
                    If IsDBNull(gobjRsAdo.Fields("amt").Value) = True Then
                        amt_dif1 = 0
                    Else
                        If gobjRsAdo.Fields("amt").Value < 0 Then
                            amt_dif1 = gobjRsAdo.Fields("amt").Value * (-1)
                        Else
                            amt_dif1 = gobjRsAdo.Fields("amt").Value
                        End If
                    End If
                    ' The Ref. No. column shows the job id.
                    Throw_Values(cntc) = gobjRsAdo.Fields("jobid").Value
                    cntc = cntc + 1
                    If AppGlobals.Comp_CompanyDateType = gCnst_CompanyDateType_FY Then
                        Throw_Values(cntc) = gobjInitMain(CDate(gobjRsAdo.Fields("dated").Value))
                    Else
                        Throw_Values(cntc) = Format(gobjRsAdo.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    cntc = cntc + 1
                    If AppGlobals.Comp_CompanyDateType = gCnst_CompanyDateType_FY Then
                        Throw_Values(cntc) = gobjInitMain(CDate(gobjRsAdo.Fields("duedated").Value))
                    Else
                        Throw_Values(cntc) = Format(gobjRsAdo.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    cntc = cntc + 1
                    Throw_Values(cntc) = gobjMasterService.Vchtype2ShortName(gobjRsAdo.Fields("vchtype").Value)
                    cntc = cntc + 1
                    Throw_Values(cntc) = gobjRsAdo.Fields("Iname").Value
                    cntc = cntc + 1
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(gobjRsAdo.Fields("munit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("munit").Value
                        End If
                        cntc = cntc + 1
                        ' The ordered quantity goes into the cell and into the footer at the same
                        ' index. A blank footer entry is set to 0 first; e.g. blank, then 12.5,
                        ' then 4 gives a footer of 16.5.
                        Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                            Throw_Total_Footer(cntc) = 0
                        End If
                        Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("mqty1").Value), 2)
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the absolute amount divided by the signed ordered quantity,
                            ' e.g. 250 over 10 gives 25. Each unit group divides the same amount
                            ' by its own quantity.
                            Throw_Values(cntc) = variant_round(amt_dif1 / gobjRsAdo.Fields("mqty1").Value, 2)
                            cntc = cntc + 1
                        End If
                        'CALCULATING SECOND UNIT COLUMN
                        If IsDBNull(gobjRsAdo.Fields("aunit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("aunit").Value
                        End If
                        cntc = cntc + 1
                        ' The alternate quantity follows the same cell-and-footer pattern at its
                        ' own index.
                        Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                            Throw_Total_Footer(cntc) = 0
                        End If
                        Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("aqty1").Value), 2)
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        If ReportFilters(7) = "Y" Then
                            Throw_Values(cntc) = variant_round(amt_dif1 / gobjRsAdo.Fields("aqty1").Value, 2)
                            cntc = cntc + 1
                        End If

                        'CALCULATING THIRD UNIT COLUMN
                        If IsDBNull(gobjRsAdo.Fields("sunit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("sunit").Value
                        End If
                        cntc = cntc + 1
                        ' The sub quantity follows the same cell-and-footer pattern at its own
                        ' index.
                        Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                            Throw_Total_Footer(cntc) = 0
                        End If
                        Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("sqty1").Value), 2)
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        If ReportFilters(7) = "Y" Then
                            Throw_Values(cntc) = variant_round(amt_dif1 / gobjRsAdo.Fields("sqty1").Value, 2)
                            cntc = cntc + 1
                            ' Amount on an order row is the absolute ordered amount, rounded and
                            ' added to the amount footer.
                            Throw_Values(cntc) = variant_round(amt_dif1, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + amt_dif1, 2)
                            cntc = cntc + 1
                        End If
                    Else
                        ' Single-unit modes read unit and qty1, with the same blank, footer and
                        ' price rules as the All branch.
                        If IsDBNull(gobjRsAdo.Fields("unit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("unit").Value
                        End If
                        cntc = cntc + 1
                        Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                            Throw_Total_Footer(cntc) = 0
                        End If
                        Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("qty1").Value), 2)
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        If ReportFilters(7) = "Y" Then
                            Throw_Values(cntc) = variant_round(amt_dif1 / gobjRsAdo.Fields("qty1").Value, 2)
                            cntc = cntc + 1
                            Throw_Values(cntc) = variant_round(amt_dif1, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + amt_dif1, 2)
                            cntc = cntc + 1
                        End If
                    End If
                    Dim itm As ListViewItem
                    itm = New ListViewItem(Throw_Values)
                    ' The tag holds voucher code, series and voucher type, each followed by a
                    ' semicolon, e.g. 120;3;11; for voucher 120 of series 3 and type 11.
                    itm.Tag = gobjRsAdo.Fields("vchcode").Value & ";" & gobjRsAdo.Fields("series").Value & ";" & gobjRsAdo.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itm)
                Else
                    ' Adjustment rows leave Ord. Qty blank, show the adjusted quantity and then
                    ' the pending balance. tlamt_dif1 is the absolute ordered amount for the item,
                    ' party and job, or 0 when there is none.
                    If IsDBNull(gobjRsAdo.Fields("tlamt").Value) Then
                        tlamt_dif1 = 0
                    Else
                        If gobjRsAdo.Fields("tlamt").Value < 0 Then
                            tlamt_dif1 = gobjRsAdo.Fields("tlamt").Value * (-1)
                        Else
                            tlamt_dif1 = gobjRsAdo.Fields("tlamt").Value
                        End If
                    End If
                    Throw_Values(cntc) = gobjRsAdo.Fields("jobid").Value
                    cntc = cntc + 1
                    If AppGlobals.Comp_CompanyDateType = gCnst_CompanyDateType_FY Then
                        Throw_Values(cntc) = gobjInitMain(CDate(gobjRsAdo.Fields("dated").Value))
                    Else
                        Throw_Values(cntc) = Format(gobjRsAdo.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    cntc = cntc + 1
                    If AppGlobals.Comp_CompanyDateType = gCnst_CompanyDateType_FY Then
                        Throw_Values(cntc) = gobjInitMain(CDate(gobjRsAdo.Fields("duedated").Value))
                    Else
                        Throw_Values(cntc) = Format(gobjRsAdo.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    cntc = cntc + 1
                    Throw_Values(cntc) = gobjMasterService.Vchtype2ShortName(gobjRsAdo.Fields("vchtype").Value)
                    cntc = cntc + 1
                    Throw_Values(cntc) = gobjRsAdo.Fields("Iname").Value
                    cntc = cntc + 1

                    If ReportFilters(6) = "All" Then
                        If IsDBNull(gobjRsAdo.Fields("munit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("munit").Value
                        End If
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        ' mqty1 arrives negated by the query. The cell and the footer use its
                        ' absolute value, so -3 and 3 both show and add 3.
                        If gobjRsAdo.Fields("mqty1").Value < 0 Then
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("mqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("mqty1").Value * (-1)), 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("mqty1").Value), 2)
                            cntc = cntc + 1
                        End If

                        ' NewVar123pri is the ordered main total on this row. It is used only when
                        ' this is the first adjustment row, since later rows only add to pri1.
                        If IsDBNull(gobjRsAdo.Fields("tlmqty1").Value) Then
                            NewVar123pri = 0
                        Else
                            NewVar123pri = gobjRsAdo.Fields("tlmqty1").Value
                        End If
                        ' Writes the sign-flipped value back into the recordset field, so mqty1
                        ' holds the raw method-2 sum again. The balance lines below read it from
                        ' the field.
                        gobjRsAdo.Fields("mqty1").Value = gobjRsAdo.Fields("mqty1").Value * (-1)
                        ' The first adjustment row seeds pri1 with the ordered total plus the raw
                        ' sum. Later rows add their raw sum. Example: ordered 10 and raw sums -3
                        ' then -2 give 7 then 5.
                        If cntr1 = 0 Then
                            pri1 = NewVar123pri + gobjRsAdo.Fields("mqty1").Value
                            cntr1 = 1
                        Else
                            pcntr1 = pri1 + gobjRsAdo.Fields("mqty1").Value
                            pri1 = pcntr1
                        End If
                        ' Only the shown figure is made positive. pri1 keeps its sign for later
                        ' rows and for the amount at the end of this row.
                        If pri1 < 0 Then
                            Throw_Values(cntc) = variant_round(pri1 * -1, 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(pri1, 2)
                            cntc = cntc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price on an adjustment row is ordered amount over ordered quantity,
                            ' e.g. 500 over 10 gives 50. With no ordered total the cell stays
                            ' blank, but cntc still advances.
                            If Not IsDBNull(gobjRsAdo.Fields("tlmqty1").Value) Then Throw_Values(cntc) = variant_round(tlamt_dif1 / gobjRsAdo.Fields("tlmqty1").Value, 2)
                            cntc = cntc + 1
                        End If
                        If IsDBNull(gobjRsAdo.Fields("aunit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("aunit").Value
                        End If
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1

                        ' The alternate adjusted quantity uses the same absolute-value rule as
                        ' mqty1.
                        If gobjRsAdo.Fields("aqty1").Value < 0 Then
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("aqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("aqty1").Value * (-1)), 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("aqty1").Value), 2)
                            cntc = cntc + 1
                        End If


                        ' r is the ordered alternate total. sec1 is seeded once from it, guarded
                        ' by cntr2, in the same way pri1 is.
                        If IsDBNull(gobjRsAdo.Fields("tlaqty1").Value) Then
                            r = 0
                        Else
                            r = gobjRsAdo.Fields("tlaqty1").Value
                        End If
                        gobjRsAdo.Fields("aqty1").Value = gobjRsAdo.Fields("aqty1").Value * (-1)
                        If cntr2 = 0 Then
                            sec1 = r + gobjRsAdo.Fields("aqty1").Value
                            cntr2 = 1
                        Else
                            asch1 = sec1 + gobjRsAdo.Fields("aqty1").Value
                            sec1 = asch1
                        End If
                        ' As with pri1, only the shown value is made positive. sec1 keeps its sign,
                        ' so a balance of -5 and a following raw sum of -2 give -7, shown as 7.
                        If sec1 < 0 Then
                            Throw_Values(cntc) = variant_round(sec1 * -1, 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(sec1, 2)
                            cntc = cntc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(gobjRsAdo.Fields("tlaqty1").Value) Then Throw_Values(cntc) = variant_round(tlamt_dif1 / gobjRsAdo.Fields("tlaqty1").Value, 2)
                            cntc = cntc + 1
                        End If
                        If IsDBNull(gobjRsAdo.Fields("sunit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("sunit").Value
                        End If
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        ' The sub adjusted quantity uses the same absolute-value rule as mqty1.
                        If gobjRsAdo.Fields("sqty1").Value < 0 Then
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("sqty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("sqty1").Value * (-1)), 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("sqty1").Value), 2)
                            cntc = cntc + 1
                        End If
                        ' NewVar123sec is the ordered sub total. pcntr12 is seeded from it on the
                        ' first adjustment row, guarded by cntr3.
                        If IsDBNull(gobjRsAdo.Fields("tlsqty1").Value) Then
                            NewVar123sec = 0
                        Else
                            NewVar123sec = gobjRsAdo.Fields("tlsqty1").Value
                        End If
                        gobjRsAdo.Fields("sqty1").Value = gobjRsAdo.Fields("sqty1").Value * (-1)
                        If cntr3 = 0 Then
                            pcntr12 = NewVar123sec + gobjRsAdo.Fields("sqty1").Value
                            cntr3 = 1
                        Else
                            ach1 = pcntr12 + gobjRsAdo.Fields("sqty1").Value
                            pcntr12 = ach1
                        End If
                        ' As with sec1, only the shown sub-unit balance is made positive.
                        If pcntr12 < 0 Then
                            Throw_Values(cntc) = variant_round(pcntr12 * -1, 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(pcntr12, 2)
                            cntc = cntc + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' The sub price divides the same ordered amount by the ordered sub
                            ' quantity.
                            If Not IsDBNull(gobjRsAdo.Fields("tlsqty1").Value) Then Throw_Values(cntc) = variant_round(tlamt_dif1 / gobjRsAdo.Fields("tlsqty1").Value, 2)
                            cntc = cntc + 1
                        End If
                        ' The single Amount cell prices the main-unit balance: ordered amount over
                        ' ordered main quantity, times signed pri1. Example: 500 over 10 times 7
                        ' gives 350, added to the amount footer. A negative pri1 gives a negative
                        ' amount. When tlmqty1 is DBNull the cell stays blank and the footer is
                        ' only set to 0 if it was blank.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(gobjRsAdo.Fields("tlmqty1").Value) Then Throw_Values(cntc) = variant_round((tlamt_dif1 / gobjRsAdo.Fields("tlmqty1").Value) * pri1, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            If Not IsDBNull(gobjRsAdo.Fields("tlmqty1").Value) Then Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl((tlamt_dif1 / gobjRsAdo.Fields("tlmqty1").Value) * pri1), 2)
                            cntc = cntc + 1
                        End If
                    Else
                        ' Single-unit modes read unit, qty1 and tlqty1, with the same blank and
                        ' footer rules as the All branch.
                        If IsDBNull(gobjRsAdo.Fields("unit").Value) Then
                        Else
                            Throw_Values(cntc) = gobjRsAdo.Fields("unit").Value
                        End If
                        cntc = cntc + 1
                        Throw_Values(cntc) = ""
                        cntc = cntc + 1
                        If gobjRsAdo.Fields("qty1").Value < 0 Then
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("qty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("qty1").Value * (-1)), 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(gobjRsAdo.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl(gobjRsAdo.Fields("qty1").Value), 2)
                            cntc = cntc + 1
                        End If
                        ' qty1 is not sign-flipped in this branch, so subtracting it matches
                        ' adding the raw sum in the All branch. Example: ordered 10 and qty1
                        ' values 3 then 2 give a balance of 7, then 5.
                        If IsDBNull(gobjRsAdo.Fields("tlqty1").Value) Then
                            NewVar1 = 0
                        Else
                            NewVar1 = gobjRsAdo.Fields("tlqty1").Value
                        End If
                        ' NewVar123 marks the balance as seeded. After the first adjustment row,
                        ' the tlqty1 of later rows does not enter the balance.
                        If NewVar123 = 0 Then
                            NewVar1Value = NewVar1 - gobjRsAdo.Fields("qty1").Value
                            NewVar123 = 1
                        Else
                            Rectype1 = NewVar1Value - gobjRsAdo.Fields("qty1").Value
                            NewVar1Value = Rectype1
                        End If
                        ' Only the shown value is made positive. NewVar1Value keeps its sign for
                        ' the next row and the amount below.
                        If NewVar1Value < 0 Then
                            Throw_Values(cntc) = variant_round(NewVar1Value * -1, 2)
                            cntc = cntc + 1
                        Else
                            Throw_Values(cntc) = variant_round(NewVar1Value, 2)
                            cntc = cntc + 1
                        End If

                        ' Price is ordered amount over ordered quantity. The amount multiplies
                        ' that price by the signed balance, e.g. 50 times -1 gives -50, which is
                        ' added to the footer as it is.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(gobjRsAdo.Fields("tlqty1").Value) Then Throw_Values(cntc) = variant_round(tlamt_dif1 / gobjRsAdo.Fields("tlqty1").Value, 2)
                            cntc = cntc + 1
                            If Not IsDBNull(gobjRsAdo.Fields("tlqty1").Value) Then Throw_Values(cntc) = variant_round((tlamt_dif1 / gobjRsAdo.Fields("tlqty1").Value) * NewVar1Value, 2)
                            If Len(Trim(Throw_Total_Footer(cntc))) = 0 Then
                                Throw_Total_Footer(cntc) = 0
                            End If
                            If Not IsDBNull(gobjRsAdo.Fields("tlqty1").Value) Then Throw_Total_Footer(cntc) = variant_round(CDbl(Throw_Total_Footer(cntc)) + CDbl((tlamt_dif1 / gobjRsAdo.Fields("tlqty1").Value) * NewVar1Value), 2)
                            cntc = cntc + 1
                        End If
                    End If
                    Dim itm As ListViewItem
                    itm = New ListViewItem(Throw_Values)
                    ' Same tag layout as order rows, so whatever reads a selected item can handle
                    ' both kinds the same way.
                    itm.Tag = gobjRsAdo.Fields("vchcode").Value & ";" & gobjRsAdo.Fields("series").Value & ";" & gobjRsAdo.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itm)
                End If
                ' Reached for every row whatever its method, so the loop always advances to the
                ' next record.
                gobjRsAdo.MoveNext()

            Loop
            ' Releases the recordset once every row, or every row up to an abort, has been added.
            gobjRsAdo.Close()
        End If
        ' These settings and flags run after both branches, so a kept list is also left in details
        ' view with both flags set.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        ' reportAbort is left True after every call, so the next load must clear it before its
        ' loop can add any rows.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Processes pending window messages so that the hidden progress bar and the filled list
        ' are redrawn before control returns.
        Windows.Forms.Application.DoEvents()

    End Sub

End Class
