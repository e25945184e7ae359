' Builds a pending internal challan report for one item, party and reference number, broken down
' by five parameter fields, in a ListView. The one method reads its filters from ReportFilters by
' position and builds a single SQL text from two UNION ALL branches, one for method-1 rows and one
' for method-2 rows. It runs that text through QueryExecutor and walks the recordset in date,
' reference and method order. Method-1 rows fill the ordered quantity, price and amount, while
' method-2 rows fill the adjusted quantity and a running pending balance that starts from the
' ordered total. Column totals build up in the caller's Throw_Total_Footer array by column index,
' and shared AppGlobals flags mark the report as finished on every exit.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' the from and to dates, 5 "Due" to filter on due date (anything else uses the voucher date),
    ''' 6 the unit mode, 7 "Y" to add price and amount columns, 8 RefCode, 9 RecType, and 10 to 14
    ''' the five parameter filters, where blank means no filter. Throw_Total_Footer needs one slot
    ''' for each column built below, because totals are stored at the column's index.
    ''' </summary>
    Public Sub loadPendingInternalChallanItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A 1-based row counter used only to work out the progress bar percentage.
        Dim ReportRowNo As Integer
        ' When the refresh box is ticked and a report has already been loaded, the list is not
        ' cleared or rebuilt. The call only raises the finish flags, hides the progress bar and
        ' falls through to the shared grid settings at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the flag before the build means a later call made while RefreshReport is
            ' still ticked takes the branch above and keeps the current rows.
            ReportReload = True
            ' This list is placed in the vchtype IN clause of the method-1 branch only. The
            ' method-2 branch has no voucher-type test.
            Dim Typ As String = "11,4,39" 'IC-MG
            ' CLng throws if either filter is not numeric. Because both values end up as numbers,
            ' they are joined into every subquery and both outer WHERE clauses without quotes.
            Dim RefCode As Long = CLng(ReportFilters(8))
            Dim RecType As Long = CLng(ReportFilters(9))

            LableHading.Text = "Pending Internal Challan Item wise Parameters details"

            ' Columns are rebuilt on each load because their count depends on the unit mode in
            ' filter 6 and the price flag in filter 7.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            msubRefreshReportsWithFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            msubRefreshReportsWithFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim itemGrpMaster As New MasterConfig.udtMasterItemGrp

            ' The item name is turned into its master code (master type 6), then into its parent
            ' group code, and that group's settings are loaded. Only ParameterConfigType is read
            ' from them later, and it decides how the parameter filter names are looked up.
            itemGrpMaster = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))
            ' The order of these columns must match the order in which the row loop advances j.
            ' Both colList entries and Throw_Total_Footer slots are placed by position, not by
            ' column name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

            ' "All" gives three unit blocks of unit, ordered, adjusted and pending quantity, so
            ' the grid has 18 columns, or 22 when filter 7 is "Y": one price per block plus a
            ' single Amount column at the end. Any other mode gives 10 columns, or 12 with price
            ' and amount.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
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

            ' The header shows the five parameter filters side by side, each passed through
            ' MasterParameterCode2Name, whether or not it is blank.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))
            ' The company's date setting picks between CDateMDY and a fixed day-month-year
            ' pattern. The same choice is repeated for every date cell in the loop.
            If AppGlobals.Comp_CompanyDateType = DateTypeMDY Then
                Lbl_Header2.Text = "From : " & CDateMDY(CDate(ReportFilters(3))) & " To : " & CDateMDY(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            Dim condition1 As String
            ' condition1 is added to the correlated subqueries (alias ip). It limits each sum to
            ' rows inside the same date window, on the same date field as the outer filter, and to
            ' rows whose five parameter values equal those of the outer row being summarised.
            If ReportFilters(5) = "Due" Then
                condition1 = " and ip.duedate>=" & CDateSQL(CDate(ReportFilters(3)), 0, False) & " and ip.duedate<=" & CDateSQL(CDate(ReportFilters(4)), 0, False) & _
                " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            Else
                condition1 = " and ip.dated>=" & CDateSQL(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & CDateSQL(CDate(ReportFilters(4)), 0, False) & _
                " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            End If

            ' colList has 41 slots (0 to 40) and is reused for every row. Cond collects the
            ' parameter tests and is appended to both branches' WHERE clauses.
            Dim colList(40) As String : Dim Cond As String = ""

            ' The first branch returns method-1 rows. Its column list must match the second branch
            ' in count and order for UNION ALL, which is why the tl and p columns appear here as
            ' constant zeros.
            Dim sql As String = "select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Here mqty1 is the main quantity summed over every method-1 row of the item, ref
                ' code and rectype in the window with the same parameters. It is not limited to
                ' the outer row's voucher, so all method-1 rows sharing those parameters show the
                ' same total.
                sql = sql & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as mqty1,0 as tlmqty1,0 as pmqty1,"

                ' The unit name comes from a second master1 row whose code is stored on the item's
                ' own master row (master type 6). It is NULL when no such row exists, which the
                ' loop checks before using it.
                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                sql = sql & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as aqty1,0 as tlaqty1,0 as paqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                sql = sql & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as sqty1,0 as tlsqty1,0 as psqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                sql = sql & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as qty1,0 as tlqty1,0 as pqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sql = sql & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as qty1,0 as tlqty1,0 as pqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sql = sql & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as qty1,0 as tlqty1,0 as pqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            ' amt is the amount summed over the same method-1 rows as the quantity. tlamt is a
            ' constant zero here so the column lines up with the second branch.
            sql = sql & " (select sum(amount) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as amt,0 as tlamt"

            ' The outer filter uses due date or voucher date according to filter 5, the same field
            ' that condition1 uses inside the subqueries.
            If ReportFilters(5) = "Due" Then
                sql = sql & "  from vchitemref where  method=1 and rectype = " & RecType & "  and vchtype in(" & Typ & ")" _
                & "  and duedate>=" & CDateSQL(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CDateSQL(CDate(ReportFilters(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where  method=1 and rectype = " & RecType & "  and vchtype in(" & Typ & ")" _
                & "  and dated>=" & CDateSQL(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CDateSQL(CDate(ReportFilters(4)), 0, False) & ""
            End If

            ' Item and party names are resolved to master codes (types 6 and 11) and compared as
            ' bare numbers.
            sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  " & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""

            ' Single quotes in the reference number are doubled before it is quoted. For example,
            ' AB'12 becomes 'AB''12'.
            sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & RefCode & "  and rectype = " & RecType & ""

            ' Only the method-1 branch keeps vouchers whose tran1 row has matissrectype 4 or 3.
            sql = sql & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3))"

            ' With config type 0, parameter names are looked up with -1 as the group argument;
            ' otherwise the item's parent group code is passed. When the lookup returns 0, the
            ' column is compared with the typed text. Otherwise it is compared with the fixed
            ' prefix followed by the code, so a code of 25 gives para1 = '@#@#@#25'.
            If itemGrpMaster.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    Dim para1 As Integer = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If para1 = 0 Then
                        Cond = Cond & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        Cond = Cond & " and para1 = '@#@#@#" & para1 & "'"
                    End If

                End If
                If ReportFilters(11) <> "" Then
                    Dim para2 As Integer = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If para2 = 0 Then
                        Cond = Cond & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        Cond = Cond & " and para2 = '@#@#@#" & para2 & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Dim para3 As Integer = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If para3 = 0 Then
                        Cond = Cond & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        Cond = Cond & " and para3 = '@#@#@#" & para3 & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    Dim para4 As Integer = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If para4 = 0 Then
                        Cond = Cond & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        Cond = Cond & " and para4 = '@#@#@#" & para4 & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    Dim para5 As Integer = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If para5 = 0 Then
                        Cond = Cond & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        Cond = Cond & " and para5 = '@#@#@#" & para5 & "'"
                    End If
                End If
            Else
                ' itmGrp is the same parent group code that was used to load itemGrpMaster above.
                Dim itmGrp As Long = 0
                itmGrp = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    Dim para1 As Integer = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, itmGrp)
                    If para1 = 0 Then
                        Cond = Cond & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        Cond = Cond & " and para1 = '@#@#@#" & para1 & "'"
                    End If

                End If
                If ReportFilters(11) <> "" Then
                    Dim para2 As Integer = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, itmGrp)
                    If para2 = 0 Then
                        Cond = Cond & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        Cond = Cond & " and para2 = '@#@#@#" & para2 & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Dim para3 As Integer = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, itmGrp)
                    If para3 = 0 Then
                        Cond = Cond & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        Cond = Cond & " and para3 = '@#@#@#" & para3 & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    Dim para4 As Integer = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, itmGrp)
                    If para4 = 0 Then
                        Cond = Cond & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        Cond = Cond & " and para4 = '@#@#@#" & para4 & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    Dim para5 As Integer = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, itmGrp)
                    If para5 = 0 Then
                        Cond = Cond & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        Cond = Cond & " and para5 = '@#@#@#" & para5 & "'"
                    End If
                End If
            End If
            ' Grouping gives one output row for each voucher, date, reference and parameter
            ' combination. All quantity columns come from the correlated subqueries, not from the
            ' grouped rows.
            sql = sql & Cond & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"

            ' UNION ALL keeps every row from both branches without removing duplicates, and the
            ' ORDER BY at the end sorts the combined set.
            sql = sql & " union all "
            ' The second branch returns method-2 rows with the same column layout as the first.
            sql = sql & " select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql = sql & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' mqty1 is the negated sum of method-2 main quantities for this voucher only.
                ' tlmqty1 is the full method-1 total, computed just as in the first branch. pmqty1
                ' sums the voucher's main quantity across all methods, with no date or parameter
                ' test.
                sql = sql & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as mqty1,"

                sql = sql & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlmqty1,"

                sql = sql & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pmqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                sql = sql & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as aqty1,"

                sql = sql & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlaqty1,"

                sql = sql & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as paqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                sql = sql & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as sqty1,"

                sql = sql & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlsqty1,"

                sql = sql & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as psqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' These are the same three sums as in the All block, but over the single chosen
                ' unit column and under the shared qty1, tlqty1 and pqty1 names.
                sql = sql & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as qty1,"

                sql = sql & " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlqty1,"

                sql = sql & " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                sql = sql & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as qty1,"

                sql = sql & " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlqty1,"

                sql = sql & " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                sql = sql & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as qty1,"

                sql = sql & " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlqty1,"

                sql = sql & " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & ") as pqty1,"

                sql = sql & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            ' amt is the negated method-2 amount for this voucher. tlamt is the full method-1
            ' amount, and the loop turns it into an average rate for method-2 rows.
            sql = sql & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=2 " & condition1 & ") as amt,"

            sql = sql & " (select sum(amount) from vchitemref as ip where  ip.rectype = " & RecType & "  and ip.itemcode=vchitemref.itemcode  and ip.vchtype<>0     and ip.refcode=" & RefCode & "  and ip.method=1 " & condition1 & ") as tlamt"

            ' This outer filter has the same date, item, party and reference tests as the first
            ' branch, but no voucher-type list and no tran1 test.
            If ReportFilters(5) = "Due" Then
                sql = sql & "  from vchitemref where method=2 and rectype = " & RecType & "  and duedate>=" & CDateSQL(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CDateSQL(CDate(ReportFilters(4)), 0, False) & ""
            Else
                sql = sql & "  from vchitemref where method=2 and rectype = " & RecType & " and dated>=" & CDateSQL(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CDateSQL(CDate(ReportFilters(4)), 0, False) & ""
            End If
            sql = sql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  " & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""
            sql = sql & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & RefCode & "  and rectype = " & RecType & ""
            ' Cond is not cleared, so the tests built here are appended after the ones already
            ' built for the first branch. The second WHERE therefore holds each parameter test
            ' twice, joined by AND, which selects the same rows.
            If itemGrpMaster.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    Dim para1 As Integer = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If para1 = 0 Then
                        Cond = Cond & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        Cond = Cond & " and para1 = '@#@#@#" & para1 & "'"
                    End If

                End If
                If ReportFilters(11) <> "" Then
                    Dim para2 As Integer = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If para2 = 0 Then
                        Cond = Cond & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        Cond = Cond & " and para2 = '@#@#@#" & para2 & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Dim para3 As Integer = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If para3 = 0 Then
                        Cond = Cond & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        Cond = Cond & " and para3 = '@#@#@#" & para3 & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    Dim para4 As Integer = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If para4 = 0 Then
                        Cond = Cond & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        Cond = Cond & " and para4 = '@#@#@#" & para4 & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    Dim para5 As Integer = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If para5 = 0 Then
                        Cond = Cond & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        Cond = Cond & " and para5 = '@#@#@#" & para5 & "'"
                    End If
                End If
            Else
                Dim itmGrp As Long = 0
                itmGrp = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    Dim para1 As Integer = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, itmGrp)
                    If para1 = 0 Then
                        Cond = Cond & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        Cond = Cond & " and para1 = '@#@#@#" & para1 & "'"
                    End If

                End If
                If ReportFilters(11) <> "" Then
                    Dim para2 As Integer = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, itmGrp)
                    If para2 = 0 Then
                        Cond = Cond & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        Cond = Cond & " and para2 = '@#@#@#" & para2 & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    Dim para3 As Integer = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, itmGrp)
                    If para3 = 0 Then
                        Cond = Cond & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        Cond = Cond & " and para3 = '@#@#@#" & para3 & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    Dim para4 As Integer = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, itmGrp)
                    If para4 = 0 Then
                        Cond = Cond & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        Cond = Cond & " and para4 = '@#@#@#" & para4 & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    Dim para5 As Integer = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, itmGrp)
                    If para5 = 0 Then
                        Cond = Cond & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        Cond = Cond & " and para5 = '@#@#@#" & para5 & "'"
                    End If
                End If
            End If
            ' The sort covers the whole union. On the same date and reference, method-1 rows come
            ' before method-2 rows, and the running pending balance below depends on this order
            ' because it seeds from the first method-2 row it meets.
            sql = sql & Cond & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"
            ' These variables live outside the loop so balances carry from row to row. purprice,
            ' mpurprice, apurprice and spurprice are used only as 0/1 first-row flags. tlsum,
            ' atlsum, atlsum1 and stlsum hold the running balances for the single unit and the
            ' main, alternate and sub units.
            Dim tlsum As Double = 0
            Dim purprice As Double = 0
            Dim tlsum1 As Double = 0
            Dim tpurprice As Double = 0
            Dim tlamt As Double = 0
            Dim tmamt As Double = 0
            Dim atlsum As Double = 0
            Dim mpurprice As Double = 0
            Dim asum As Double = 0
            Dim tmpurprice As Double = 0
            Dim atlsum1 As Double = 0
            Dim apurprice As Double = 0
            Dim asum1 As Double = 0
            Dim tapurprice As Double = 0
            Dim stlsum As Double = 0
            Dim spurprice As Double = 0
            Dim stlsum1 As Double = 0
            Dim tspurprice As Double = 0
            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            ReportRowNo = 1
            Do While rs.EOF <> True
                ' This method never sets reportAbort to False and sets it to True on every exit.
                ' The caller must therefore clear it before a load, or the loop stops before the
                ' first row.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' The ratio is converted to the bar's Integer value. For example, row 3 of 8 gives
                ' 37.5, which rounds to 38.
                PrgressBar.Value = (ReportRowNo / rs.RecordCount) * 100 : ReportRowNo = ReportRowNo + 1 'Progress Status
                ' Every row resets the slots, because unit cells are only written when the unit is
                ' not NULL. Without the reset, the previous row's text would stay in those cells.
                colList(0) = "" : colList(1) = "" : colList(2) = "" : colList(3) = "" : colList(4) = "" : colList(5) = "" : colList(6) = "" : colList(7) = "" : colList(8) = "" : colList(9) = "" : colList(10) = "" : colList(11) = "" : colList(12) = "" : colList(13) = "" : colList(14) = "" : colList(15) = "" : colList(16) = "" : colList(17) = "" : colList(18) = "" : colList(19) = "" : colList(20) = "" : colList(21) = "" : colList(22) = "" : colList(23) = "" : colList(24) = "" : colList(25) = "" : colList(26) = "" : colList(27) = "" : colList(28) = "" : colList(29) = "" : colList(30) = "" : colList(31) = "" : colList(32) = "" : colList(33) = "" : colList(34) = "" : colList(35) = "" : colList(36) = "" : colList(37) = ""

                ' j is the column cursor. Each cell is written at j and then j is advanced, so j
                ' always equals the column index, and Throw_Total_Footer(j) is that column's
                ' total.
                Dim j As Integer = 0
                ' Method-1 rows fill the ordered quantity, price and amount. Every other row,
                ' which the query limits to method 2, fills the adjusted quantity and the running
                ' balance.
                If rs("method").Value = 1 Then
                    ' A NULL amount counts as zero, and a negative one is made positive, so prices
                    ' and the amount are shown as positive values.
                    If IsDBNull(rs("amt").Value) = True Then
                        tmamt = 0
                    Else
                        If rs("amt").Value < 0 Then
                            tmamt = rs("amt").Value * -1
                        Else
                            tmamt = rs("amt").Value
                        End If
                    End If
                    colList(j) = rs("refno").Value

                    j = j + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeMDY Then
                        colList(j) = CDateMDY(CDate(rs("dated").Value))
                    Else
                        colList(j) = Format(rs("dated").Value, "dd-MM-yyyy")
                    End If

                    j = j + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeMDY Then
                        colList(j) = CDateMDY(CDate(rs("duedate").Value))
                    Else
                        colList(j) = Format(rs("duedate").Value, "dd-MM-yyyy")
                    End If
                    j = j + 1

                    colList(j) = Trim(rs("vchno").Value)

                    j = j + 1
                    ' The numeric voucher type is shown through its short name from MasterData.
                    colList(j) = MasterData.Vchtype2ShortName(rs("vchtype").Value)

                    j = j + 1
                    colList(j) = rs("pname").Value
                    j = j + 1
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(rs("munit").Value) = False Then
                            colList(j) = rs("munit").Value
                        End If

                        j = j + 1
                        ' The ordered quantity cell and its column total are both rounded to two
                        ' places. A blank total slot is first set to 0, then the stored text and
                        ' the new quantity are added as numbers.
                        colList(j) = FormatRound(rs("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("mqty1").Value), 2)
                        ' Method-1 rows leave the adjusted and pending cells blank. Those cells
                        ' are filled only on method-2 rows.
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        If ReportFilters(7) = "Y" Then
                            ' The main price is the absolute amount divided by the main ordered
                            ' quantity. For example, 5000 over 100 gives 50.
                            colList(j) = FormatRound(tmamt / rs("mqty1").Value, 2)
                            j = j + 1
                        End If
                        If IsDBNull(rs("aunit").Value) = False Then
                            colList(j) = rs("aunit").Value
                        End If
                        j = j + 1
                        colList(j) = FormatRound(rs("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("aqty1").Value), 2)

                        j = j + 1
                        colList(j) = ""

                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        If ReportFilters(7) = "Y" Then
                            ' The alternate price divides the same amount by the alternate
                            ' quantity, so each unit block shows the rate for its own unit.
                            colList(j) = FormatRound(tmamt / rs("aqty1").Value, 2)
                            j = j + 1
                        End If
                        If IsDBNull(rs("sunit").Value) = False Then
                            colList(j) = rs("sunit").Value
                        End If
                        j = j + 1
                        colList(j) = FormatRound(rs("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("sqty1").Value), 2)
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        If ReportFilters(7) = "Y" Then
                            colList(j) = FormatRound(tmamt / rs("sqty1").Value, 2)
                            j = j + 1
                            ' The single Amount column follows the sub block and is the only
                            ' amount total that method-1 rows add to.
                            colList(j) = FormatRound(tmamt, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + tmamt, 2)
                            j = j + 1
                        End If
                    Else
                        ' The single-unit layout is unit at 6, ordered at 7, adjusted at 8,
                        ' pending at 9, then price at 10 and amount at 11 when filter 7 is "Y".
                        If IsDBNull(rs("unit").Value) = False Then
                            colList(j) = rs("unit").Value
                        End If
                        j = j + 1
                        colList(j) = FormatRound(rs("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                            Throw_Total_Footer(j) = 0
                        End If
                        Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("qty1").Value), 2)
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        If ReportFilters(7) = "Y" Then
                            ' The price is the absolute amount over the ordered quantity, as in
                            ' the All layout.
                            colList(j) = FormatRound(tmamt / rs("qty1").Value, 2)
                            j = j + 1
                            colList(j) = FormatRound(tmamt, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + tmamt, 2)
                            j = j + 1
                        End If
                    End If

                    Dim Lv As ListViewItem

                    Lv = New ListViewItem(colList)

                    ' The tag is voucher code, series and voucher type, each followed by a
                    ' semicolon. For example, a voucher with code 1234, series 5 and type 11 gives
                    ' "1234;5;11;".
                    Lv.Tag = rs("vchcode").Value & ";" & rs("series").Value & ";" & rs("vchtype").Value & ";"
                    MastList.Items.Add(Lv)
                Else
                    ' For method-2 rows the rate comes from the absolute method-1 total amount. A
                    ' NULL total counts as zero.
                    If IsDBNull(rs("tlamt").Value) = True Then
                        tlamt = 0
                    Else
                        If rs("tlamt").Value < 0 Then
                            tlamt = rs("tlamt").Value * -1
                        Else
                            tlamt = rs("tlamt").Value
                        End If
                    End If
                    colList(j) = rs("refno").Value

                    j = j + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeMDY Then
                        colList(j) = CDateMDY(CDate(rs("dated").Value))
                    Else
                        colList(j) = Format(rs("dated").Value, "dd-MM-yyyy")
                    End If

                    j = j + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeMDY Then
                        colList(j) = CDateMDY(CDate(rs("duedate").Value))
                    Else
                        colList(j) = Format(rs("duedate").Value, "dd-MM-yyyy")
                    End If

                    j = j + 1
                    colList(j) = Trim(rs("vchno").Value)

                    j = j + 1
                    colList(j) = MasterData.Vchtype2ShortName(rs("vchtype").Value)

                    j = j + 1
                    colList(j) = rs("pname").Value
                    j = j + 1
                    ' In the All layout each unit block on a method-2 row leaves the ordered cell
                    ' blank, shows the adjusted quantity as a positive number, and then shows the
                    ' running pending balance.
                    If ReportFilters(6) = "All" Then
                        If IsDBNull(rs("munit").Value) = False Then
                            colList(j) = rs("munit").Value
                        End If
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        ' The adjusted cell and its column total always use the absolute value,
                        ' whichever sign mqty1 has.
                        If rs("mqty1").Value < 0 Then
                            colList(j) = FormatRound(rs("mqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("mqty1").Value * -1), 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(rs("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("mqty1").Value), 2)
                            j = j + 1
                        End If

                        ' The ordered main total on this row is used only to seed the balance on
                        ' the first method-2 row.
                        If IsDBNull(rs("tlmqty1").Value) = True Then
                            tmpurprice = 0
                        Else
                            tmpurprice = rs("tlmqty1").Value
                        End If
                        ' Flipping the sign writes the raw method-2 sum back into the recordset
                        ' field, undoing the query's *-1, before it is added to the balance.
                        rs("mqty1").Value = rs("mqty1").Value * -1

                        ' On the first method-2 row the balance starts from the ordered total;
                        ' after that each row only adds to it. For example, with 100 ordered and
                        ' raw sums of -30 and then -20, the balance goes 70 and then 50.
                        If mpurprice = 0 Then
                            atlsum = tmpurprice + rs("mqty1").Value
                            mpurprice = 1
                        Else
                            asum = atlsum + rs("mqty1").Value
                            atlsum = asum
                        End If
                        ' The pending cell shows the balance as a positive number, while atlsum
                        ' keeps its sign for the next row and for the amount.
                        If atlsum < 0 Then
                            colList(j) = FormatRound(atlsum * -1, 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(atlsum, 2)
                            j = j + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The rate is the total method-1 amount over the total main ordered
                            ' quantity. For example, 5000 over 100 gives 50. The cell stays blank
                            ' when that total is NULL.
                            If IsDBNull(rs("tlmqty1").Value) = False Then colList(j) = FormatRound(tlamt / rs("tlmqty1").Value, 2)
                            j = j + 1
                        End If

                        'Second Unit Calculation
                        If IsDBNull(rs("aunit").Value) = False Then
                            ' The alternate block repeats the main block's steps with its own
                            ' fields, seed flag and balance.
                            colList(j) = rs("aunit").Value
                        End If
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        ' The adjusted alternate quantity is shown and totalled as an absolute
                        ' value.
                        If rs("aqty1").Value < 0 Then
                            colList(j) = FormatRound(rs("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("aqty1").Value * -1), 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(rs("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("aqty1").Value), 2)
                            j = j + 1
                        End If
                        ' The ordered alternate total seeds atlsum1 on the first method-2 row
                        ' only.
                        If IsDBNull(rs("tlaqty1").Value) = True Then
                            tapurprice = 0
                        Else
                            tapurprice = rs("tlaqty1").Value
                        End If
                        ' The sign is flipped back to the raw method-2 sum before it is added to
                        ' the alternate balance.
                        rs("aqty1").Value = rs("aqty1").Value * -1

                        ' apurprice is separate from mpurprice, but both are set on the same first
                        ' method-2 row, so all unit balances seed together.
                        If apurprice = 0 Then
                            atlsum1 = tapurprice + rs("aqty1").Value
                            apurprice = 1
                        Else
                            asum1 = atlsum1 + rs("aqty1").Value
                            atlsum1 = asum1
                        End If
                        ' As with the main-unit balance, only the shown alternate balance is made
                        ' positive. atlsum1 keeps its sign for the next row.
                        If atlsum1 < 0 Then
                            colList(j) = FormatRound(atlsum1 * -1, 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(atlsum1, 2)
                            j = j + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The alternate rate is the same total amount divided by the alternate
                            ' ordered total.
                            If IsDBNull(rs("tlaqty1").Value) = False Then colList(j) = FormatRound(tlamt / rs("tlaqty1").Value, 2)
                            j = j + 1
                        End If


                        ' The sub block follows the same steps with sqty1, tlsqty1, spurprice and
                        ' stlsum.
                        If IsDBNull(rs("sunit").Value) = False Then
                            colList(j) = rs("sunit").Value
                        End If
                        j = j + 1
                        colList(j) = ""

                        j = j + 1
                        ' The adjusted sub quantity is shown and totalled as an absolute value.
                        If rs("sqty1").Value < 0 Then
                            colList(j) = FormatRound(rs("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("sqty1").Value * -1), 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(rs("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("sqty1").Value), 2)
                            j = j + 1
                        End If

                        ' The ordered sub total is used only to seed stlsum.
                        If IsDBNull(rs("tlsqty1").Value) = True Then
                            tspurprice = 0
                        Else
                            tspurprice = rs("tlsqty1").Value
                        End If
                        ' The sign is flipped back to the raw method-2 sum before the sub balance
                        ' is updated.
                        rs("sqty1").Value = rs("sqty1").Value * -1

                        If spurprice = 0 Then
                            stlsum = tspurprice + rs("sqty1").Value
                            spurprice = 1
                        Else
                            stlsum1 = stlsum + rs("sqty1").Value
                            stlsum = stlsum1
                        End If
                        ' As with the alternate unit, only the shown sub balance is made positive.
                        If stlsum < 0 Then
                            colList(j) = FormatRound(stlsum * -1, 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(stlsum, 2)
                            j = j + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The sub rate is the total amount over the sub ordered total.
                            If IsDBNull(rs("tlsqty1").Value) = False Then colList(j) = FormatRound(tlamt / rs("tlsqty1").Value, 2)
                            j = j + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The Amount cell is the main-unit rate times the signed main balance.
                            ' For example, a rate of 50 and a balance of 70 give 3500. It uses
                            ' atlsum even in the All layout, and it comes out negative when that
                            ' balance is below zero.
                            If IsDBNull(rs("tlmqty1").Value) = False Then colList(j) = FormatRound(tlamt / rs("tlmqty1").Value * atlsum, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If


                            ' The Amount total adds the same rate-times-balance figure, rounded,
                            ' and only when the main ordered total is not NULL.
                            If IsDBNull(rs("tlmqty1").Value) = False Then Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(tlamt / rs("tlmqty1").Value * atlsum), 2)
                            j = j + 1
                        End If
                    Else
                        ' The single-unit method-2 layout is unit at 6, a blank ordered cell at 7,
                        ' adjusted at 8, balance at 9, then rate and amount.
                        If IsDBNull(rs("unit").Value) = False Then
                            colList(j) = rs("unit").Value
                        End If
                        j = j + 1
                        colList(j) = ""
                        j = j + 1
                        ' The adjusted cell and its total use the absolute value of qty1.
                        If rs("qty1").Value < 0 Then
                            colList(j) = FormatRound(rs("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("qty1").Value * -1), 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(rs("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If
                            Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(rs("qty1").Value), 2)
                            j = j + 1
                        End If

                        ' The ordered total on this row seeds tlsum only on the first method-2
                        ' row.
                        If IsDBNull(rs("tlqty1").Value) = True Then
                            tpurprice = 0
                        Else
                            tpurprice = rs("tlqty1").Value
                        End If
                        ' Flipping the sign writes the raw method-2 sum back into the field before
                        ' it is added to tlsum.
                        rs("qty1").Value = rs("qty1").Value * -1

                        ' This is the same seed-then-add rule as the main unit. With 40 ordered
                        ' and a raw sum of -10, tlsum becomes 30.
                        If purprice = 0 Then
                            tlsum = tpurprice + rs("qty1").Value
                            purprice = 1
                        Else
                            tlsum1 = tlsum + rs("qty1").Value
                            tlsum = tlsum1
                        End If
                        ' Only the shown single-unit balance is made positive. tlsum keeps its sign
                        ' for the next row and the amount.
                        If tlsum < 0 Then
                            colList(j) = FormatRound(tlsum * -1, 2)
                            j = j + 1
                        Else
                            colList(j) = FormatRound(tlsum, 2)
                            j = j + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The rate is the total method-1 amount over the ordered total, and
                            ' the cell stays blank when that total is NULL.
                            If IsDBNull(rs("tlqty1").Value) = False Then colList(j) = FormatRound(tlamt / rs("tlqty1").Value, 2)
                            j = j + 1

                            ' The amount is the rate times the signed balance. For example, a rate
                            ' of 50 and a balance of 30 give 1500. The same value is added to the
                            ' Amount total.
                            If IsDBNull(rs("tlqty1").Value) = False Then colList(j) = FormatRound(tlamt / rs("tlqty1").Value * tlsum, 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then
                                Throw_Total_Footer(j) = 0
                            End If

                            If IsDBNull(rs("tlqty1").Value) = False Then Throw_Total_Footer(j) = FormatRound(Throw_Total_Footer(j) + CDbl(tlamt / rs("tlqty1").Value * tlsum), 2)
                            j = j + 1
                        End If
                    End If

                    Dim Lv As ListViewItem
                    Lv = New ListViewItem(colList)

                    ' This tag uses the same semicolon layout as method-1 rows, so any code that
                    ' reads it can treat both row kinds alike.
                    Lv.Tag = rs("vchcode").Value & ";" & rs("series").Value & ";" & rs("vchtype").Value & ";"
                    MastList.Items.Add(Lv)
                End If

                ' The loop advances here on both row kinds, and an abort leaves the loop before
                ' this line.
                rs.MoveNext()
            Loop
            ' The recordset is closed only on the build path; the refresh-skip path never opens
            ' one.
            rs.Close()
        End If

        ' These grid settings are applied on both the build path and the refresh-skip path.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are set to True on every exit. The next load therefore depends on the caller
        ' resetting reportAbort.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
