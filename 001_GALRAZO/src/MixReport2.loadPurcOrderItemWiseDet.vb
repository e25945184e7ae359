' Builds a pending purchase order detail report for one reference number, item and party, and
' loads it into a ListView. The report filters, read from ReportFilters by position, set the
' column layout and the header labels, and they are spliced into one SQL text. That text unions
' order lines (method 1) with adjustment lines (method 2) from vchitemref and is run through
' QueryExecutor. Each record becomes a list row. Order rows show the ordered quantity. Adjustment
' rows show the adjusted quantity and a running pending balance, seeded from the order total.
' Column totals are added into the caller's Throw_Total_Footer array by column position.
' ReportReload and AppGlobals.reportAbort decide whether a load runs and when it stops.
Imports ADODB

Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by index: 0 party name, 1 reference number, 2 item name, 3 and 4 the
    ''' date range, 5 "Due" to filter on due date, 6 unit mode ("ALL", "Main", "Alternate", "Sub"),
    ''' 7 "Y" for price columns, 8 refcode, 9 rectype, 10 MC name, 11 bin name, and 12 to 16 the
    ''' five parameter values. MastList receives the columns and rows, the header labels receive
    ''' text, and Throw_Total_Footer must have a slot for every column index written.
    ''' </summary>
    Sub loadPurcOrderItemWiseDet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' The shared settings and master service are held in locals. AccMaster performs every
        ' name-to-code lookup below, and MasterConf loads the item group that decides how
        ' parameter names are resolved.
        Dim MasterConf As GALRAZO.MasterConfig = MasterSettings
        Dim AccMaster As GALRAZO.MasterService = MasterData
        ' When the refresh box is ticked and a load has already run (ReportReload True), nothing
        ' is rebuilt and the list keeps its current rows. Only the abort flags are set and the
        ' progress bar is hidden, the same closing steps that also run after the If.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is passed by reference, so the caller sees True after any load. If the
            ' refresh box is ticked, the next call then takes the no-reload branch above.
            ReportReload = True
            Dim vchtype As Long
            Dim partycode As Long
            Dim gparicode As Long
            Dim refcodeval As Long
            Dim rectypeval As Long
            LableHading.Text = "Pending Purchase Orders Details"
            ' The order voucher type is fixed to 13. It is concatenated into every "vchtype
            ' in(...)" clause, so the outer order filter and all order-total subqueries use the
            ' same type.
            vchtype = 13
            ' The party name becomes a master code through type argument 2. That number filters
            ' both halves of the query through partycode.
            partycode = AccMaster.MasterName2Code(ReportFilters.Item(0), 2, 0)
            ' CLng throws on an empty or non-numeric entry, so filters 8 and 9 must already hold
            ' numbers. Both values recur in the outer filters and in every correlated subquery.
            refcodeval = CLng(ReportFilters.Item(8))
            rectypeval = CLng(ReportFilters.Item(9))
            ' Rows and columns are cleared before the layout is rebuilt, because the column count
            ' depends on filters 6 and 7 and can differ from the previous load.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call Rep_Calc_Position(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call Rep_Calc_Position(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' These five leading columns are filled at tmpstr indexes 0 to 4 for both row kinds.
            ' Every column added below must stay in the order the loop fills tmpstr, because
            ' tmpstr and Throw_Total_Footer are both indexed by column position.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' "ALL" gives main, alternate and sub groups of four columns each, plus two price
            ' columns per group when filter 7 is "Y". That makes 5 + 3 × 6 = 23 columns with
            ' prices and 5 + 3 × 4 = 17 without, so the highest index written is 22 or 16.
            If ReportFilters.Item(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)

                ' Price and Amount appear only when filter 7 is exactly "Y". The loop tests the
                ' same condition before writing those cells, so column positions and tmpstr
                ' positions move together.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Single-unit layout: one Units, Ord., Adj. and Pending group, plus Price and
                ' Amount. That gives 11 columns with prices and 9 without, filled from the generic
                ' qty1 and unit fields of the query.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If


            ' With the sad_Date company date type, the range is printed by Date2StrDMY. Otherwise
            ' filters 3 and 4 pass through CDate and the dd-MM-yyyy format, so in that branch they
            ' must be convertible by CDate.
            If AppGlobals.Comp_CompanyDateType = sad_Date Then
                Lbl_Header2.Text = "From : " + Date2StrDMY(ReportFilters.Item(3)) + " To : " + Date2StrDMY(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' All five parameter filters are printed as given, empty ones included, so the header
            ' always shows the Para 1 to Para 5 labels.
            Lbl_Header3.Text = "Para 1 : " & ReportFilters.Item(12) & ",Para 2 : " & ReportFilters.Item(13) & ",Para 3 : " & ReportFilters.Item(14) & ",Para 4 : " & ReportFilters.Item(15) & ",Para 5 : " & ReportFilters.Item(16)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            ' Only one of bin name and MC name is printed, chosen by the inventory bin setting.
            ' The query below filters on both codes either way.
            If InventorySettings.EnableBin = True Then
                Lbl_Header5.Text = "Bin Name : " & ReportFilters.Item(11)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)
            End If

            ' tmpstr has 41 slots (0 to 40). Each row resets 0 to 37, and the highest index
            ' written is 22, in "ALL" mode with prices. The ListViewItem is built from the whole
            ' array, so unused trailing slots become blank subitems beyond the defined columns.
            Dim tmpstr(40) As String
            Dim SQLQuerry As String
            Dim ParaCond As String
            Dim para2code As Long
            Dim paracode As Integer
            Dim ItemGrp As MasterConfig.udtMasterItemGrp
            Dim Listitem As ListViewItem
            Dim i As Integer
            Dim rs As Recordset
            ' ParaCond collects one " and paraN = '...'" condition for each non-empty parameter
            ' filter. It starts empty here and is spliced into the first SELECT and later into the
            ' second.
            ParaCond = ""
            para2code = -1
            ' The item group comes from the item name (type argument 6), then the item's parent
            ' group code. Its ParameterConfigType decides whether parameter names are resolved
            ' without a group (-1) or within that parent group.
            ItemGrp = MasterConf.LoadItemGrpMaster(AccMaster.MasterCode2ParGrpCode(AccMaster.MasterName2Code(ReportFilters.Item(2), 6, 0)))


            ' The first SELECT returns order lines (method 1). Both halves of the UNION ALL must
            ' yield the same columns in the same order: the 17 grouped columns, series, Iname,
            ' pname, then the unit-mode columns, then amt and tlamt.
            SQLQuerry = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "ALL" Then
                ' On an order row, mqty1 sums Mainqty over every method-1 line of the order type
                ' that shares this item, MC, bin, refcode, rectype and all five parameters. It is
                ' not limited to this row's voucher or reference number. When the para columns are
                ' not NULL, the row itself meets these conditions and is part of its own sum.
                SQLQuerry = SQLQuerry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                ' The zero columns fill the slots that the second SELECT uses for order totals
                ' (tl...) and per-voucher totals (p...), keeping the UNION ALL column count and
                ' order aligned.
                SQLQuerry = SQLQuerry + "0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master1 name whose code appears in the item's v1 column.
                ' The alternate and sub units read v4 and v8 the same way further down.
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SQLQuerry = SQLQuerry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                SQLQuerry = SQLQuerry + "0 as tlaqty1,0 as paqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SQLQuerry = SQLQuerry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                SQLQuerry = SQLQuerry + "0 as tlsqty1,0 as psqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Single-unit modes use the generic aliases qty1, tlqty1, pqty1 and unit, which
                ' the loop reads for any mode other than "ALL". A mode value outside these four
                ' selects none of them, so filter 6 must hold one of the four listed values.
                SQLQuerry = SQLQuerry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                SQLQuerry = SQLQuerry + "0 as tlqty1,0 as pqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                SQLQuerry = SQLQuerry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                SQLQuerry = SQLQuerry + "0 as tlqty1,0 as pqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                SQLQuerry = SQLQuerry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                SQLQuerry = SQLQuerry + "0 as tlqty1,0 as pqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated sum of amount over the same order lines used for the quantities,
            ' and the loop negates it back before display. tlamt is a zero placeholder here to
            ' match the second SELECT.
            SQLQuerry = SQLQuerry & " (select sum(amount)*-1 from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,0 as tlamt"
            ' Filter 5 chooses whether the range from filters 3 and 4 applies to duedate or to the
            ' voucher date. Both ends of the range are inclusive.
            If ReportFilters.Item(5) = "Due" Then
                SQLQuerry = SQLQuerry & "  from vchitemref where  method=1 and rectype = " & rectypeval & "  and vchtype in(" & vchtype & ")  "
                SQLQuerry = SQLQuerry & "  and duedate>=" & FormatDateSql(ReportFilters.Item(3), 0, False) & "  and duedate<=" & FormatDateSql(ReportFilters.Item(4), 0, False) & ""
            Else
                SQLQuerry = SQLQuerry & "  from vchitemref where  method=1 and rectype = " & rectypeval & "  and vchtype in(" & vchtype & ")  "
                SQLQuerry = SQLQuerry & "  and dated>=" & FormatDateSql(ReportFilters.Item(3), 0, False) & "  and dated<=" & FormatDateSql(ReportFilters.Item(4), 0, False) & ""
            End If
            ' Item, MC and bin names are turned into codes again at each place they are spliced
            ' in. The outer filter and every subquery therefore compare against the same looked-up
            ' codes.
            SQLQuerry = SQLQuerry & " and itemcode = " & AccMaster.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            SQLQuerry = SQLQuerry & " and partycode = " & partycode & ""

            ' Filters 12 to 16 map to para1 to para5. With configuration type 0, every lookup
            ' passes -1 as the group argument.
            If ItemGrp.ParameterConfigType = 0 Then

                If ReportFilters.Item(12) <> "" Then
                    ' When the lookup returns 0, the column is compared with the typed text, with
                    ' single quotes doubled. Otherwise it is compared with the "@#@#@#" prefix
                    ' followed by the code. A filter resolving to code 57 produces para1 =
                    ' '@#@#@#57'.
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(12), 1, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para1 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para1 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(13), 2, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para2 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para2 = '@#@#@#" & paracode & "'"
                    End If
                End If

                If ReportFilters.Item(14) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(14), 3, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para3 = '" & Replace(CStr(ReportFilters.Item(14)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para3 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(15) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(15), 4, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para4 = '" & Replace(CStr(ReportFilters.Item(15)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para4 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(16) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(16), 5, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para5 = '" & Replace(CStr(ReportFilters.Item(16)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para5 = '@#@#@#" & paracode & "'"
                    End If
                End If
            Else

                ' Group-scoped configuration: the same five lookups pass the item's parent group
                ' code where the branch above passes -1. The matching rules for 0 and non-zero
                ' codes are unchanged.
                gparicode = AccMaster.MasterCode2ParGrpCode(AccMaster.MasterName2Code(ReportFilters.Item(2), 6, 0))
                If ReportFilters.Item(12) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(12), 1, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para1 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para1 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(13), 2, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para2 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para2 = '@#@#@#" & paracode & "'"
                    End If
                End If

                If ReportFilters.Item(14) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(14), 3, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para3 = '" & Replace(CStr(ReportFilters.Item(14)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para3 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(15) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(15), 4, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para4 = '" & Replace(CStr(ReportFilters.Item(15)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para4 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(16) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(16), 5, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para5 = '" & Replace(CStr(ReportFilters.Item(16)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para5 = '@#@#@#" & paracode & "'"
                    End If
                End If

            End If

            ' The reference number is quoted with its single quotes doubled. Appending "" turns a
            ' Nothing filter into an empty string. The rectype condition repeats one already in
            ' the outer WHERE.
            SQLQuerry = SQLQuerry & ParaCond & "  and refno = " & Chr(39) & Replace(ReportFilters.Item(1) & "", "'", "''") & Chr(39) & " and refcode =" & refcodeval & "  and rectype = " & rectypeval & ""
            ' Grouping on every plain selected column merges vchitemref lines with identical keys
            ' into one report row. The correlated subqueries read vchitemref directly, so their
            ' sums do not depend on this grouping.
            SQLQuerry = SQLQuerry + " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5"

            ' UNION ALL keeps every adjustment row even if it duplicates an order row. The ORDER
            ' BY at the very end applies to the combined result.
            SQLQuerry = SQLQuerry + " union all "
            SQLQuerry = SQLQuerry + " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "ALL" Then
                ' On an adjustment row, mqty1 is the negated Mainqty sum of method-2 lines in the
                ' same voucher (vchcode) for this item, MC, bin, refcode and parameters. It has no
                ' voucher type restriction beyond vchtype<>0.
                SQLQuerry = SQLQuerry & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as mqty1,"
                ' tlmqty1 is the same order-total sum that the first SELECT returns as mqty1, so
                ' each adjustment row carries the ordered quantity used to seed the pending
                ' balance.
                SQLQuerry = SQLQuerry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlmqty1,"
                ' pmqty1 sums Mainqty for this voucher over all methods, since it has no method
                ' condition. The loop never reads the p... columns.
                SQLQuerry = SQLQuerry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pmqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                SQLQuerry = SQLQuerry & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1,"
                SQLQuerry = SQLQuerry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlaqty1,"
                SQLQuerry = SQLQuerry & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as paqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                SQLQuerry = SQLQuerry & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1,"
                SQLQuerry = SQLQuerry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlsqty1,"
                SQLQuerry = SQLQuerry & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as psqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                SQLQuerry = SQLQuerry & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                SQLQuerry = SQLQuerry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                SQLQuerry = SQLQuerry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                SQLQuerry = SQLQuerry & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                SQLQuerry = SQLQuerry & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                SQLQuerry = SQLQuerry & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                SQLQuerry = SQLQuerry & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1,"
                SQLQuerry = SQLQuerry & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlqty1,"
                SQLQuerry = SQLQuerry & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as pqty1,"
                SQLQuerry = SQLQuerry + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated amount of this voucher's method-2 lines. tlamt is the un-negated
            ' amount of all matching order lines, which the loop divides by the order quantity to
            ' get an average order price.
            SQLQuerry = SQLQuerry & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt,"
            SQLQuerry = SQLQuerry & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeval & "  and ip.itemcode=vchitemref.itemcode   and ip.mccode=" & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and ip.bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & refcodeval & "  and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as tlamt"
            If ReportFilters.Item(5) = "Due" Then
                ' The adjustment half filters only on method 2 and rectype here, not on vchtype.
                ' Adjustments from any voucher type appear if they match the dates, item, codes,
                ' party, parameters and reference.
                SQLQuerry = SQLQuerry & "  from vchitemref where method=2 and rectype = " & rectypeval & "  "
                SQLQuerry = SQLQuerry & "  and duedate>=" & FormatDateSql(ReportFilters.Item(3), 0, False) & "  and duedate<=" & FormatDateSql(ReportFilters.Item(4), 0, False) & ""
            Else
                SQLQuerry = SQLQuerry & "  from vchitemref where method=2 and rectype = " & rectypeval & " "
                SQLQuerry = SQLQuerry & "  and dated>=" & FormatDateSql(ReportFilters.Item(3), 0, False) & "  and dated<=" & FormatDateSql(ReportFilters.Item(4), 0, False) & ""
            End If
            SQLQuerry = SQLQuerry & " and itemcode = " & AccMaster.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & AccMaster.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & AccMaster.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            SQLQuerry = SQLQuerry & " and partycode = " & partycode & ""

            ' ParaCond is not cleared before this block. The conditions built for the first SELECT
            ' stay, and the same filters are appended again, so the second SELECT carries each
            ' parameter condition twice.
            If ItemGrp.ParameterConfigType = 0 Then

                If ReportFilters.Item(12) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(12), 1, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para1 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para1 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(13), 2, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para2 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para2 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(14), 3, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para3 = '" & Replace(CStr(ReportFilters.Item(14)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para3 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(15) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(15), 4, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para4 = '" & Replace(CStr(ReportFilters.Item(15)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para4 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(16) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(16), 5, 0, -1)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para5 = '" & Replace(CStr(ReportFilters.Item(16)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para5 = '@#@#@#" & paracode & "'"
                    End If
                End If
            Else
                gparicode = AccMaster.MasterCode2ParGrpCode(AccMaster.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(12) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(12), 1, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para1 = '" & Replace(CStr(ReportFilters.Item(12)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para1 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(13), 2, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para2 = '" & Replace(CStr(ReportFilters.Item(13)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para2 = '@#@#@#" & paracode & "'"
                    End If
                End If

                If ReportFilters.Item(14) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(14), 3, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para3 = '" & Replace(CStr(ReportFilters.Item(14)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para3 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(15) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(15), 4, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para4 = '" & Replace(CStr(ReportFilters.Item(15)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para4 = '@#@#@#" & paracode & "'"
                    End If
                End If
                If ReportFilters.Item(16) <> "" Then
                    paracode = AccMaster.MasterParaName2Code(ReportFilters.Item(16), 5, 0, gparicode)
                    If paracode = 0 Then
                        ParaCond = ParaCond & " and para5 = '" & Replace(CStr(ReportFilters.Item(16)), "'", "''") & "'"
                    Else
                        ParaCond = ParaCond & " and para5 = '@#@#@#" & paracode & "'"
                    End If
                End If
            End If

            SQLQuerry = SQLQuerry & ParaCond & "  and refno = " & Chr(39) & Replace(ReportFilters.Item(1) & "", "'", "''") & Chr(39) & " and refcode =" & refcodeval & "  and rectype = " & rectypeval & ""

            ' Sorting by date, then reference number, then method puts an order line ahead of
            ' adjustments with the same date and reference. The pending balance in the loop
            ' accumulates in this order.
            SQLQuerry = SQLQuerry + " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,refno,method"


            ' There is one running balance per unit group. sumtotqty1/2/3 hold pending main,
            ' alternate and sub quantities, sumprevqty1/2/3 are 0/1 flags marking whether a
            ' balance has been seeded, and prevqty1/2/3 hold the intermediate sum. Single-unit
            ' modes use the ...1 set whichever unit was chosen.
            Dim Main1QtyPrev As Double
            Dim Alt1QtyPrev As Double
            Dim Sub1QtyPrev As Double
            Dim sumprevqty1 As Double
            Dim sumtotqty1 As Double
            Dim sumprevqty2 As Double
            Dim sumtotqty2 As Double
            Dim sumprevqty3 As Double
            Dim sumtotqty3 As Double
            Dim prevqty1 As Double
            Dim prevqty2 As Double
            Dim prevqty3 As Double

            sumtotqty1 = 0
            sumprevqty1 = 0
            prevqty1 = 0
            Main1QtyPrev = 0
            sumtotqty2 = 0
            sumprevqty2 = 0
            prevqty2 = 0
            Alt1QtyPrev = 0
            sumtotqty3 = 0
            sumprevqty3 = 0
            prevqty3 = 0
            Sub1QtyPrev = 0

            rs = New ADODB.Recordset
            ' The progress calculation divides by rs.RecordCount, so it relies on the recordset
            ' returned here reporting its row count.
            rs = QueryExecutor.RunSqlQueryReturn(SQLQuerry, 1)
            ' tmpcntr is declared outside this method and is reset here to count rows for the
            ' progress bar. With 4 rows the bar reads 25, 50, 75, then 100.
            tmpcntr = 1
            Do While rs.EOF = False

                ' The abort flag is only tested here, never cleared. This method sets it True on
                ' exit, so a later load reaches no rows unless something resets the flag before
                ' the loop.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = (tmpcntr / rs.RecordCount) * 100
                tmpcntr = tmpcntr + 1
                ' Clearing the slots keeps cells from a longer previous row out of the current
                ' one, because tmpstr is reused for every ListViewItem.
                For i = 0 To 37
                    tmpstr(i) = ""
                Next i
                i = 0
                ' Order rows (method 1) show the ordered quantity under Ord. Qty and leave Adj.
                ' Qty and Pending Qty blank.
                If rs.Fields("method").Value = 1 Then
                    tmpstr(i) = rs.Fields("refno").Value
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = sad_Date Then
                        tmpstr(i) = Date2StrDMY(rs.Fields("dated").Value)
                    Else
                        tmpstr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    tmpstr(i) = Trim(rs.Fields("vchno").Value)
                    i = i + 1
                    ' Vchtype2ShortName turns the numeric voucher type into the text shown in the
                    ' Type column.
                    tmpstr(i) = AccMaster.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    i = i + 1
                    tmpstr(i) = rs.Fields("pname").Value
                    i = i + 1
                    If ReportFilters.Item(6) = "ALL" Then
                        tmpstr(i) = rs.Fields("munit").Value
                        i = i + 1
                        ' Footer totals follow one pattern. A blank footer cell is first set to 0,
                        ' then the value is added and stored back as text through NumToStr, and
                        ' the next row parses it again with CDbl. Since i is the column position,
                        ' slot 6 holds the main Ord. Qty total in "ALL" mode.
                        tmpstr(i) = NumToStr(rs.Fields("mqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty1").Value), 2)
                        i = i + 1
                        ' The Adj. and Pending cells are left blank on order rows. Their footer
                        ' slots are only touched by adjustment rows.
                        tmpstr(i) = ""
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The query returned amt negated, so amt * -1 is the order amount.
                            ' Price is that amount over the quantity. With amount 500 and mqty1
                            ' 10, Price shows 50 and Amount shows 500, and 500 is added to the
                            ' Amount footer.
                            tmpstr(i) = NumToStr(((rs.Fields("amt").Value * -1) / rs.Fields("mqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr(rs.Fields("amt").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("amt").Value) * -1, 2)
                            i = i + 1
                        End If
                        tmpstr(i) = rs.Fields("aunit").Value
                        i = i + 1
                        tmpstr(i) = NumToStr(rs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty1").Value), 2)
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The alternate and sub prices divide the same amount by their own
                            ' quantities. With amount 500, main 10 and alternate 20, prices are 50
                            ' and 25, while every Amount column shows 500 and adds it to its own
                            ' footer.
                            tmpstr(i) = NumToStr(((rs.Fields("amt").Value * -1) / rs.Fields("aqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr(rs.Fields("amt").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("amt").Value * -1), 2)
                            i = i + 1
                        End If
                        tmpstr(i) = rs.Fields("sunit").Value
                        i = i + 1
                        tmpstr(i) = NumToStr(rs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty1").Value), 2)
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            tmpstr(i) = NumToStr(((rs.Fields("amt").Value * -1) / rs.Fields("sqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr(rs.Fields("amt").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("amt").Value * -1), 2)
                            i = i + 1
                        End If
                    Else
                        tmpstr(i) = rs.Fields("unit").Value
                        i = i + 1
                        tmpstr(i) = NumToStr(rs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty1").Value), 2)
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If ReportFilters.Item(7) = "Y" Then
                            tmpstr(i) = NumToStr(((rs.Fields("amt").Value * -1) / rs.Fields("qty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr(rs.Fields("amt").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("amt").Value * -1), 2)
                            i = i + 1
                        End If
                    End If
                    Listitem = New ListViewItem(tmpstr)
                    ' The tag stores vchcode, series and vchtype separated by semicolons, with a
                    ' trailing semicolon, for example 1024;3;13;, so code reading the selected row
                    ' can locate the voucher.
                    Listitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Listitem)
                Else
                    ' Adjustment rows (method 2) leave Ord. Qty blank and show the adjusted
                    ' quantity, the pending balance after this adjustment, and a price taken from
                    ' the order totals.
                    tmpstr(i) = rs.Fields("refno").Value
                    i = i + 1
                    If AppGlobals.Comp_CompanyDateType = sad_Date Then
                        tmpstr(i) = Date2StrDMY(rs.Fields("dated").Value)
                    Else
                        tmpstr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    tmpstr(i) = Trim(rs.Fields("vchno").Value)
                    i = i + 1
                    tmpstr(i) = AccMaster.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    i = i + 1
                    tmpstr(i) = rs.Fields("pname").Value
                    i = i + 1
                    If ReportFilters.Item(6) = "ALL" Then

                        tmpstr(i) = rs.Fields("munit").Value
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        ' The adjusted quantity is shown as a positive number whatever its sign,
                        ' and the footer adds that absolute value. A queried mqty1 of -30 or 30
                        ' both show 30.
                        If rs.Fields("mqty1").Value < 0 Then
                            tmpstr(i) = NumToStr(rs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty1").Value * -1), 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(rs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty1").Value), 2)
                            i = i + 1
                        End If
                        ' tlmqty1 is the order total. A NULL, which the SQL sum returns when no
                        ' order lines match, counts as 0 for the balance.
                        If IsDBNull(rs.Fields("tlmqty1").Value) Then
                            Main1QtyPrev = 0
                        Else
                            Main1QtyPrev = rs.Fields("tlmqty1").Value
                        End If
                        ' mqty1 is negated in the current record, so the balance and the amount
                        ' below use the voucher's stored sign instead of the query's negated one.
                        rs.Fields("mqty1").Value = rs.Fields("mqty1").Value * -1
                        ' Only the first adjustment row in the report seeds the balance from its
                        ' order total. Later rows add to the running figure and ignore their own
                        ' tlmqty1. Suppose order total is 100 and the adjustment lines sum to -30.
                        ' The query gives 30, the flip gives -30 and pending becomes 70. A second
                        ' adjustment of -20 brings pending to 50.
                        If sumprevqty1 = 0 Then
                            sumtotqty1 = Main1QtyPrev + rs.Fields("mqty1").Value
                            sumprevqty1 = 1
                        Else
                            prevqty1 = sumtotqty1 + rs.Fields("mqty1").Value
                            sumtotqty1 = prevqty1
                        End If
                        ' Pending is shown as an absolute value, while sumtotqty1 keeps its sign
                        ' for the next adjustment row.
                        If sumtotqty1 < 0 Then
                            tmpstr(i) = NumToStr(sumtotqty1 * -1, 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(sumtotqty1, 2)
                            i = i + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The adjustment price is the average order price, tlamt / tlmqty1.
                            ' The amount is that price times mqty1 * -1, which after the flip
                            ' equals the queried value again. With tlamt 5000, tlmqty1 100 and a
                            ' queried 30, Price shows 50 and Amount shows 1500.
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlmqty1").Value) * (rs.Fields("mqty1").Value * -1)), 2)
                            i = i + 1
                        End If
                        ' The alternate block repeats the main steps with aqty1, tlaqty1 and the
                        ' second balance set (sumtotqty2, sumprevqty2).
                        tmpstr(i) = rs.Fields("aunit").Value
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If rs.Fields("aqty1").Value < 0 Then
                            tmpstr(i) = NumToStr(rs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty1").Value * -1), 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(rs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty1").Value), 2)
                            i = i + 1
                        End If
                        If IsDBNull(rs.Fields("tlaqty1").Value) Then
                            Alt1QtyPrev = 0
                        Else
                            Alt1QtyPrev = rs.Fields("tlaqty1").Value
                        End If
                        rs.Fields("aqty1").Value = rs.Fields("aqty1").Value * -1
                        If sumprevqty2 = 0 Then
                            sumtotqty2 = Alt1QtyPrev + rs.Fields("aqty1").Value
                            sumprevqty2 = 1
                        Else
                            prevqty2 = sumtotqty2 + rs.Fields("aqty1").Value
                            sumtotqty2 = prevqty2
                        End If
                        If sumtotqty2 < 0 Then
                            tmpstr(i) = NumToStr(sumtotqty2 * -1, 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(sumtotqty2, 2)
                            i = i + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlaqty1").Value) * (rs.Fields("aqty1").Value * -1)), 2)
                            i = i + 1
                        End If
                        ' The sub block repeats the same steps with sqty1, tlsqty1 and the third
                        ' balance set.
                        tmpstr(i) = rs.Fields("sunit").Value
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If rs.Fields("sqty1").Value < 0 Then
                            tmpstr(i) = NumToStr(rs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty1").Value * -1), 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(rs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty1").Value), 2)
                            i = i + 1
                        End If

                        If IsDBNull(rs.Fields("tlsqty1").Value) Then
                            Sub1QtyPrev = 0
                        Else
                            Sub1QtyPrev = rs.Fields("tlsqty1").Value
                        End If
                        rs.Fields("sqty1").Value = rs.Fields("sqty1").Value * -1
                        If sumprevqty3 = 0 Then
                            sumtotqty3 = Sub1QtyPrev + rs.Fields("sqty1").Value
                            sumprevqty3 = 1
                        Else
                            prevqty3 = sumtotqty3 + rs.Fields("sqty1").Value
                            sumtotqty3 = prevqty3
                        End If
                        If sumtotqty3 < 0 Then
                            tmpstr(i) = NumToStr(sumtotqty3 * -1, 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(sumtotqty3, 2)
                            i = i + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlsqty1").Value) * (rs.Fields("sqty1").Value * -1)), 2)
                            i = i + 1
                        End If
                    Else

                        ' The single-unit block uses qty1, tlqty1 and unit for whichever of Main,
                        ' Alternate or Sub was chosen. Its cell positions match the single-group
                        ' columns added earlier.
                        tmpstr(i) = rs.Fields("unit").Value
                        i = i + 1
                        tmpstr(i) = ""
                        i = i + 1
                        If rs.Fields("qty1").Value < 0 Then
                            tmpstr(i) = NumToStr(rs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty1").Value * -1), 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(rs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty1").Value), 2)
                            i = i + 1
                        End If
                        ' The order total seeds sumtotqty1 even in Alternate or Sub mode, because
                        ' single-unit modes share the ...1 balance variables.
                        If IsDBNull(rs.Fields("tlqty1").Value) Then
                            Main1QtyPrev = 0
                        Else
                            Main1QtyPrev = rs.Fields("tlqty1").Value
                        End If
                        rs.Fields("qty1").Value = rs.Fields("qty1").Value * -1
                        If sumprevqty1 = 0 Then
                            sumtotqty1 = Main1QtyPrev + rs.Fields("qty1").Value
                            sumprevqty1 = 1
                        Else
                            prevqty1 = sumtotqty1 + rs.Fields("qty1").Value
                            sumtotqty1 = prevqty1
                        End If
                        If sumtotqty1 < 0 Then
                            tmpstr(i) = NumToStr(sumtotqty1 * -1, 2)
                            i = i + 1
                        Else
                            tmpstr(i) = NumToStr(sumtotqty1, 2)
                            i = i + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value), 2)
                            i = i + 1
                            tmpstr(i) = NumToStr((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = NumToStr(CDbl(Throw_Total_Footer(i)) + CDbl((rs.Fields("tlamt").Value / rs.Fields("tlqty1").Value) * (rs.Fields("qty1").Value * -1)), 2)
                            i = i + 1
                        End If
                    End If
                    ' Each adjustment becomes its own list row directly after the rows sorted
                    ' before it, so the Pending column reads as a running balance down the list.
                    Listitem = New ListViewItem(tmpstr)
                    Listitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Listitem)
                End If
                ' MoveNext is the loop's only advance. An exit on the abort flag leaves the
                ' remaining records unread and unlisted.
                rs.MoveNext()
            Loop
        End If

        ' These display settings run after both the reload and the skipped-reload paths, so the
        ' list always ends in details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' These steps run after every call, including a completed load, leaving reportAbort and
        ' tmpentercnt True and the progress bar hidden. DoEvents processes pending window messages
        ' before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
