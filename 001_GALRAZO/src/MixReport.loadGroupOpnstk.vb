' Builds a "Group Opening Stock" report in a ListView: first a green row for each subgroup of the
' chosen group, then a row for each item of that group with its stock quantity, unit and value as
' on the report date. ReportFilters is read by position: 0 is the report date, 1 the group name, 2
' chooses whether masterbundle lines are merged in ("N" leaves them out), 3 is "ALL" or "ONE" for
' the scope named in 4, 5 set to "N" hides zero rows, and 6 set to "Y" adds an Amount column. Item
' quantities come from one large SQL query, and the value of each item is then reworked by the
' configured stock valuation method. Quantity and value totals build up in Throw_Total_Footer.
' ReportReload and the AppGlobals flags reportAbort and tmpentercnt are shared with the caller,
' and the flags are reset at exithandler on each normal exit.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Partial Public Class MixReport

    ''' <summary>
    ''' Throw_Total_Footer must have at least five slots, and slots 2 and 4 must be blank or numeric
    ''' text, because they are added to. ReportFilters must hold at least seven items. ReportReload
    ''' is ByRef so that the flag set here is seen on the caller's next call.
    ''' </summary>
    Public Sub loadGroupOpnstk(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, _
   ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Snapshot of the inventory settings, read later for the valuation method, the
        ' separate-valuation switch and the job-work quantity switch.
        Dim udtInvSetup As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim rptgrpcount As Long


        Dim Tempsql As String
        Dim RS1 As ADODB.Recordset
        Dim RS4 As ADODB.Recordset
        Dim RSR1 As ADODB.Recordset
        Dim Listrow As ListViewItem
        Dim Mylist() As String
        Dim GrpOpnQty() As String
        Dim Selectedgrpqty As Object
        Dim tempdate As Date
        Dim OpnStkDate As Date

        ' With the refresh box ticked and a report already built once (ReportReload True), the
        ' list is not rebuilt. Only the same flag and progress-bar reset as exithandler runs, so
        ' the rows on screen stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ' Marks the report as loaded, so the next call with the refresh box ticked takes the
            ' short branch above and does not rebuild the list.
            ReportReload = True
            LableHading.Text = "Group Opening Stock"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Column order fixes the Mylist slots used below: 0 name, 1 type, 2 quantity, 3 unit,
            ' 4 amount.
            MastList.Columns.Add("Group/Item", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Left)
            ' Only the column is conditional. Mylist(4) is still filled for every row, and in
            ' Details view that value shows only when this column exists.
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)

            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            LoadList("GroupOpnstk", MastList)
            Lbl_Header4.Text = "Group : - " & ReportFilters.Item(1)
            ' The heading date follows the company date type: under Comp_AD it goes through
            ' CompanyAsOn, and otherwise the filter date is parsed and shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = Comp_AD Then
                Lbl_Header5.Text = "Report Date As On : " & CompanyAsOn(ReportFilters.Item(0))
            Else
                Lbl_Header5.Text = "Report Date As On : " + Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy")
            End If
            ' Sixteen slots are allocated, but only indexes 0 to 4 are written. The same array is
            ' reused for every row added below.
            ReDim Mylist(15)
            ' The day before the report date, for example a report date of 10-04 gives 09-04. It
            ' is used only as the costing date in valuation method 3.
            tempdate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, -1, CDate(ReportFilters.Item(0)))
            Tempsql = "Select v10 from config where mastercode=1"
            RS4 = New ADODB.Recordset
            RS4 = QueryExecutor.RunSqlQueryReturn(Tempsql, 1)
            If RS4.RecordCount > 0 Then
                Dim Co_decimalCnt As Long
                Co_decimalCnt = RS4.Fields("v10").Value
            End If
            ' Selects the valuation branch further down. Values 0, 1, 2, 3 and 5 each have a
            ' branch, and any other value leaves each item at its plain average value.
            Dim AssetvalueMethod As Integer
            AssetvalueMethod = 0
            AssetvalueMethod = udtInvSetup.StkValueMethod
            Dim jobworkqtycondition As String
            ' The two lists differ only by vchtype 39. With job-work transfer quantities enabled,
            ' lines of that type are counted; otherwise they are excluded with the rest of the
            ' list in every movement query.
            If udtInvSetup.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                jobworkqtycondition = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                jobworkqtycondition = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            ' Fetches the mastertype 5 masters whose parent is one of the codes MasterName2Code
            ' returns for the group name. The result is placed inside "in (...)", so it may hold
            ' one code or a list.
            Tempsql = "select code,name from master1 where  parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") and mastertype=5 "
            RSR1 = New ADODB.Recordset
            RSR1 = QueryExecutor.RunSqlQueryReturn(Tempsql, 1)
            ' The counter starts at 1, so the bar shows progress after each row. With 4 subgroups
            ' it steps 25, 50, 75, 100.
            rptgrpcount = 1
            While Not RSR1.EOF
                ' Only this subgroup loop checks the abort flag. Because exithandler always leaves
                ' reportAbort True, the caller has to clear it before a new run, or this loop
                ' jumps straight to exithandler.
                If AppGlobals.reportAbort = True Then
                    GoTo exithandler
                Else
                    PrgressBar.Value = (rptgrpcount / RSR1.RecordCount) * 100
                    rptgrpcount = rptgrpcount + 1
                    Mylist(0) = "" : Mylist(1) = "" : Mylist(2) = "" : Mylist(3) = ""
                    ' GetItemOpnQty gets the subgroup code, the valuation method, 0 and the group
                    ' name. Its result is turned into text and split on commas. Index 0 is read as
                    ' the quantity and index 2 as the amount, so a result with fewer than three
                    ' parts makes GrpOpnQty(2) throw an index error.
                    Selectedgrpqty = GetItemOpnQty(RSR1.Fields("code").Value, AssetvalueMethod, 0, ReportFilters(1))
                    GrpOpnQty = Split(CStr(Selectedgrpqty), ",")
                    If ReportFilters(5) = "N" Then
                        ' GrpOpnQty(0) is a string. With Option Strict Off, comparing it with 0
                        ' converts it to a number, so text such as "0.00" counts as zero and the
                        ' subgroup row is skipped.
                        If GrpOpnQty(0) <> 0 Then
                            Mylist(0) = "-> " & RSR1.Fields("name").Value
                            Mylist(1) = "Units"
                            Mylist(2) = ToDisplay2(GrpOpnQty(0), 2)
                            Mylist(3) = "Units"
                            Mylist(4) = ToDisplay2(GrpOpnQty(2), 2)
                            Listrow = New ListViewItem(Mylist)
                            Listrow.ForeColor = System.Drawing.Color.Green
                            ' The tag is a positional, semicolon-separated string. Its first field
                            ' is the report name, followed by the report date, the subgroup name
                            ' and filters 2 to 6 in order, so any reader of it depends on this
                            ' field order.
                            Listrow.Tag = "GroupOpnstk;" & ReportFilters(0) & ";" & RSR1.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                            MastList.Items.Add(Listrow)
                        End If
                    Else
                        ' With filter 5 not "N", the same subgroup row is added even when its
                        ' quantity is zero.
                        Mylist(0) = "-> " & RSR1.Fields("name").Value
                        Mylist(1) = "Units"
                        Mylist(2) = ToDisplay2(GrpOpnQty(0), 2)
                        Mylist(3) = "Units"
                        Mylist(4) = ToDisplay2(GrpOpnQty(2), 2)
                        Listrow = New ListViewItem(Mylist)
                        Listrow.ForeColor = System.Drawing.Color.Green
                        Listrow.Tag = "GroupOpnstk;" & ReportFilters(0) & ";" & RSR1.Fields("name").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(Listrow)
                    End If
                    RSR1.MoveNext()
                End If
            End While
            ' Filter 2 "N" builds a single-level item query over master1, masteropnitem and tran2.
            ' Any other value builds the two-part union in the Else branch, which also brings in
            ' masterbundle lines.
            If ReportFilters.Item(2) = "N" Then
                ' Each item row gets its name and code, four opening sums from masteropnitem (v1,
                ' v2, v3 quantities and v4 value), v25 as MRP, the parent group name, four
                ' movement sums, and three unit names.
                Tempsql = "select name as ItemName ,code,"
                If ReportFilters.Item(3) = "ALL" Then
                    Tempsql = Tempsql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf ReportFilters.Item(3) = "ONE" Then
                    ' Under "ONE" every opening sum is limited to masteropnitem rows whose
                    ' mastercode2 equals the code MasterName2Code gives for filter 4 with type 11.
                    ' The same code limits tran2 by mastercode2 and masterbundle by mccode.
                    Tempsql = Tempsql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as MainOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as AltOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as SubOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as OpeningValue ,"
                End If
                Tempsql = Tempsql & " v25 as MRP ,  "
                Tempsql = Tempsql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If ReportFilters.Item(3) = "ALL" Then
                    ' Each movement column is a correlated subquery on tran2 for the current item.
                    ' It skips the job-work vchtype list, type 4, rectype 16, and any voucher that
                    ' has a line with adjrectype 25 or 8 and vchtype 9 or 2. Its inner GROUP BY
                    ' gives at most one row, and no matching lines give NULL, which the reading
                    ' loop turns into 0.
                    Tempsql = Tempsql & "(select sum(main.v145) from tran2 as main where main." & jobworkqtycondition & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code "
                    ' Under "ALL" lines dated on or before the report date are counted. The "ONE"
                    ' branch below uses a strict "<", so lines dated on the report date itself
                    ' count only under "ALL".
                    Tempsql = Tempsql & " and main.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by main.mastercode1)  as mainqty, "
                    Tempsql = Tempsql & "(select sum(alt.v146) from tran2 as alt where alt." & jobworkqtycondition & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  alt.mastercode1=master1.code "
                    Tempsql = Tempsql & " and alt.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by alt.mastercode1)  as altqty, "
                    Tempsql = Tempsql & "(select sum(sub.v147) from tran2 as sub where sub." & jobworkqtycondition & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  sub.mastercode1=master1.code and "
                    Tempsql = Tempsql & " sub.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & "  group by sub.mastercode1)  as subqty,"
                    Tempsql = Tempsql & "(select sum(Amt.v151) from tran2 as Amt where Amt." & jobworkqtycondition & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  Amt.mastercode1=master1.code "
                    Tempsql = Tempsql & " and Amt.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by Amt.mastercode1)  as tAmt,"

                ElseIf ReportFilters.Item(3) = "ONE" Then
                    Tempsql = Tempsql & " (select sum(main.v145) from tran2 as main where main." & jobworkqtycondition & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and main.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by main.mastercode1) as mainqty, "
                    Tempsql = Tempsql & " (select sum(alt.v146) from tran2 as alt where alt." & jobworkqtycondition & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  alt.mastercode1=master1.code and alt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and alt.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by alt.mastercode1) as altqty, "
                    Tempsql = Tempsql & " (select sum(sub.v147) from tran2 as sub where sub." & jobworkqtycondition & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  sub.mastercode1=master1.code and sub.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and sub.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by sub.mastercode1) as subqty, "
                    Tempsql = Tempsql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & jobworkqtycondition & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  Amt.mastercode1=master1.code and Amt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and Amt.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by Amt.mastercode1) as tAmt, "
                End If
                ' Unit names are looked up from master1 by the codes held in the item's v1, v4 and
                ' v8 fields. Only mainUnit is shown in the list.
                Tempsql = Tempsql & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                Tempsql = Tempsql & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                Tempsql = Tempsql & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                Tempsql = Tempsql & " from master1  "
                ' Items are master1 rows of mastertype 6 with b18 = -1 under the selected group,
                ' sorted by name so the list comes out alphabetical.
                Tempsql = Tempsql & " where mastertype=6 and b18=-1"
                Tempsql = Tempsql & " and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") "
                Tempsql = Tempsql & " order by name"
            Else
                ' The inner UNION ALL yields each item twice: once with tran2 sums and once with
                ' masterbundle sums. Both copies carry the same opening, MRP, group and unit
                ' values. Grouping on those columns merges them into one row and sums only the
                ' movement columns. For example, tran2 mainqty1 30 and masterbundle mainqty1 12
                ' give mainqty 42, while an opening stock of 5 is still counted once.
                Tempsql = "select ItemName,code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,mainunit,altunit,subunit,sum(mainqty1) as mainqty,sum(altqty1) as altqty, sum(subqty1) as subqty,sum(tamt1) as tamt from("
                Tempsql = Tempsql & "select name as ItemName ,code,"
                If ReportFilters.Item(3) = "ALL" Then
                    Tempsql = Tempsql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf ReportFilters.Item(3) = "ONE" Then
                    Tempsql = Tempsql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as MainOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as AltOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as SubOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as OpeningValue ,"
                End If
                Tempsql = Tempsql & " v25 as MRP ,  "
                Tempsql = Tempsql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If ReportFilters.Item(3) = "ALL" Then
                    Tempsql = Tempsql & "(select sum(main.v145) from tran2 as main where main." & jobworkqtycondition & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code "
                    Tempsql = Tempsql & " and main.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by main.mastercode1)  as mainqty1, "
                    Tempsql = Tempsql & "(select sum(alt.v146) from tran2 as alt where alt." & jobworkqtycondition & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  alt.mastercode1=master1.code "
                    Tempsql = Tempsql & " and alt.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by alt.mastercode1)  as altqty1, "
                    Tempsql = Tempsql & "(select sum(sub.v147) from tran2 as sub where sub." & jobworkqtycondition & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  sub.mastercode1=master1.code "
                    Tempsql = Tempsql & " and sub.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by sub.mastercode1)  as subqty1,"
                    Tempsql = Tempsql & "(select sum(Amt.v151) from tran2 as Amt where Amt." & jobworkqtycondition & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  Amt.mastercode1=master1.code "
                    Tempsql = Tempsql & " and Amt.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by Amt.mastercode1)  as tAmt1,"
                ElseIf ReportFilters.Item(3) = "ONE" Then
                    Tempsql = Tempsql & " (select sum(main.v145) from tran2 as main where main." & jobworkqtycondition & " and main.type<>4 and main.rectype<>16 and main.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  main.mastercode1=master1.code and main.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and main.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by main.mastercode1) as mainqty1, "
                    Tempsql = Tempsql & " (select sum(alt.v146) from tran2 as alt where alt." & jobworkqtycondition & " and alt.type<>4 and alt.rectype<>16 and alt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  alt.mastercode1=master1.code and alt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and alt.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by alt.mastercode1) as altqty1, "
                    Tempsql = Tempsql & " (select sum(sub.v147) from tran2 as sub where sub." & jobworkqtycondition & " and sub.type<>4 and sub.rectype<>16 and sub.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  sub.mastercode1=master1.code and sub.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and sub.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                    Tempsql = Tempsql & " group by sub.mastercode1) as subqty1, "
                    Tempsql = Tempsql & " (select sum(Amt.v151) from tran2 as Amt where Amt." & jobworkqtycondition & " and Amt.type<>4 and Amt.rectype<>16 and Amt.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  Amt.mastercode1=master1.code and Amt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and Amt.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                    Tempsql = Tempsql & " group by Amt.mastercode1) as tAmt1, "
                End If
                Tempsql = Tempsql & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                Tempsql = Tempsql & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                Tempsql = Tempsql & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                Tempsql = Tempsql & " from master1  "
                ' Both halves of this union also drop items whose v45 is 4. The single-level query
                ' in the "N" branch has no such filter.
                Tempsql = Tempsql & " where mastertype=6 and b18=-1 and v45<>4 "
                Tempsql = Tempsql & " and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") "
                Tempsql = Tempsql & " union all "
                Tempsql = Tempsql & "select name as ItemName ,code,"
                If ReportFilters.Item(3) = "ALL" Then
                    Tempsql = Tempsql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code ) as MainOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code ) as AltOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code ) as SubOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code ) as OpeningValue ,"
                ElseIf ReportFilters.Item(3) = "ONE" Then
                    Tempsql = Tempsql & " (select sum(Main.v1) from masteropnitem as Main where Main.mastercode1=master1.code and Main.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as MainOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Alt.v2) from masteropnitem as Alt where Alt.mastercode1=master1.code and Alt.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as AltOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(Sub.v3) from masteropnitem as Sub where Sub.mastercode1=master1.code and Sub.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as SubOpeningStock ,"
                    Tempsql = Tempsql & " (select sum(opn.v4) from masteropnitem as opn where opn.mastercode1=master1.code and opn.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & ") as OpeningValue ,"
                End If
                Tempsql = Tempsql & " v25 as MRP ,  "
                Tempsql = Tempsql & " (select m.name from master1 as m where m.code= master1.parentgrp) as ParentGrp,"
                If ReportFilters.Item(3) = "ALL" Then
                    ' The masterbundle half sums mainqty, altqty, subqty and GrdTag_GrdAmount by
                    ' griditemcode. It keeps only vouchers that have a tran2 line with rectype
                    ' other than 16 and trantype 1, and it does not apply the adjrectype exclusion
                    ' used for tran2.
                    Tempsql = Tempsql & "(select sum(main.mainqty) from masterbundle as main where main." & jobworkqtycondition & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  main." & jobworkqtycondition & " and main.griditemcode=master1.code "
                    Tempsql = Tempsql & " and main.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by main.griditemcode)  as mainqty1, "
                    Tempsql = Tempsql & "(select sum(alt.altqty) from masterbundle as alt where alt." & jobworkqtycondition & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  alt." & jobworkqtycondition & " and alt.griditemcode=master1.code "
                    Tempsql = Tempsql & " and alt.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by alt.griditemcode)  as altqty1, "
                    Tempsql = Tempsql & "(select sum(sub.subqty) from masterbundle as sub where sub." & jobworkqtycondition & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  sub." & jobworkqtycondition & " and sub.griditemcode=master1.code"
                    Tempsql = Tempsql & " and sub.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by sub.griditemcode)  as subqty1,"
                    Tempsql = Tempsql & "(select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & jobworkqtycondition & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt." & jobworkqtycondition & " and Amt.griditemcode=master1.code "
                    Tempsql = Tempsql & "and Amt.dated <=   " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                    Tempsql = Tempsql & " group by Amt.griditemcode)  as tAmt1,"

                ElseIf ReportFilters.Item(3) = "ONE" Then
                    ' Under "ONE" masterbundle rows are matched on mccode rather than mastercode2,
                    ' with the same strict "<" date cut-off as the tran2 "ONE" subqueries.
                    Tempsql = Tempsql & " (select sum(main.mainqty) from masterbundle as main where main." & jobworkqtycondition & " and main.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  main." & jobworkqtycondition & " and main.griditemcode=master1.code and main.mccode = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and main.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by main.griditemcode) as mainqty1, "
                    Tempsql = Tempsql & " (select sum(alt.altqty) from masterbundle as alt where alt." & jobworkqtycondition & " and alt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  alt." & jobworkqtycondition & " and alt.griditemcode=master1.code and alt.mccode = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and alt.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & "  group by alt.griditemcode) as altqty1, "
                    Tempsql = Tempsql & " (select sum(sub.subqty) from masterbundle as sub where sub." & jobworkqtycondition & " and sub.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  sub." & jobworkqtycondition & " and sub.griditemcode=master1.code and sub.mccode = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and sub.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                    Tempsql = Tempsql & " group by sub.griditemcode) as subqty1, "
                    Tempsql = Tempsql & " (select sum(Amt.GrdTag_GrdAmount) from masterbundle as Amt  where Amt." & jobworkqtycondition & " and Amt.vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and  Amt." & jobworkqtycondition & " and Amt.griditemcode=master1.code and Amt.mccode = " & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                    Tempsql = Tempsql & " and Amt.dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                    Tempsql = Tempsql & " group by Amt.griditemcode) as tAmt1, "
                End If
                Tempsql = Tempsql & " (select m.name from master1 as m where m.code= master1.v1) as mainUnit, "
                Tempsql = Tempsql & "(select a.name from master1 as a where a.code= master1.v4) as altUnit, "
                Tempsql = Tempsql & "(select s.name from master1 as s where s.code= master1.v8) as subUnit "
                Tempsql = Tempsql & " from master1  "
                Tempsql = Tempsql & " where mastertype=6 and b18=-1 and v45<>4 "
                Tempsql = Tempsql & " and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 5, 0) & ") "

                ' The outer aliases mainqty, altqty, subqty and tamt line up with the field names
                ' the reading loop uses in both branches.
                Tempsql = Tempsql & ")as v group by ItemName,code,MainOpeningStock,AltOpeningStock,SubOpeningStock,OpeningValue,mrp,parentgrp,mainunit,altunit,subunit"

                Tempsql = Tempsql & " order by ItemName"
            End If
            RS1 = New ADODB.Recordset
            RS1 = QueryExecutor.RunSqlQueryReturn(Tempsql, 1)
            rptgrpcount = 1
            ' Unlike the subgroup loop, this loop has no reportAbort check, so once it starts it
            ' runs to the last item.
            While Not RS1.EOF
                PrgressBar.Value = (rptgrpcount / RS1.RecordCount) * 100
                rptgrpcount = rptgrpcount + 1
                Dim assetValue As Double
                assetValue = 0
                Dim OpeningQty As Double
                ' Each of the four values below falls back to 0 when its subquery found no rows
                ' and returned NULL.
                If Not IsDBNull(RS1.Fields("mainqty").Value) Then
                    OpeningQty = RS1.Fields("mainqty").Value
                Else
                    OpeningQty = 0
                End If
                Dim opningstock As Double
                If Not IsDBNull(RS1.Fields("MainOpeningStock").Value) Then
                    opningstock = RS1.Fields("MainOpeningStock").Value
                Else
                    opningstock = 0
                End If
                Dim opningvalue As Double
                If Not IsDBNull(RS1.Fields("OpeningValue").Value) Then
                    opningvalue = RS1.Fields("OpeningValue").Value
                Else
                    opningvalue = 0
                End If
                Dim OpeningAmount As Double
                If Not IsDBNull(RS1.Fields("tAmt").Value) Then
                    OpeningAmount = RS1.Fields("tAmt").Value
                Else
                    OpeningAmount = 0
                End If
                Dim totalopnstk As Double
                Dim totalvalue As Double

                ' Stock on the report date is opening plus net movement, and its value is opening
                ' value plus movement amount. For example, opening 5 with value 100 plus movement
                ' 15 with amount 300 gives 20 units worth 400, a rate of 20.
                totalopnstk = opningstock + OpeningQty
                totalvalue = OpeningAmount + opningvalue
                Dim AssteRate1 As Double
                ' This is Double division, so a zero quantity does not throw. 0/0 gives NaN and
                ' x/0 gives ±Infinity. The sign flip keeps a negative rate positive, and the
                ' checks further down catch NaN and Infinity.
                AssteRate1 = totalvalue / totalopnstk
                If AssteRate1 < 0 Then AssteRate1 = AssteRate1 * -1
                ' With separate per-item valuation switched on, none of the method branches run
                ' and each item keeps the plain average value computed above.
                If udtInvSetup.SeparateStkValuationMethodForItems = False Then

                    Dim ItemRatetempsql As String
                    ItemRatetempsql = ""
                    ' Method 1 prices stock at the rate of the latest vchtype 2 tran2 line dated
                    ' before the report date, narrowed to the filter 4 code under "ONE".
                    If AssetvalueMethod = 1 Then
                        If ReportFilters.Item(2) = "N" Then
                            ItemRatetempsql = "select top 1 v145,v146,v147,v151 from tran2 where " & jobworkqtycondition & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and mastercode1=" & RS1.Fields("code").Value & " and vchtype=2 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & " order by dated desc "
                        Else
                            ' With masterbundle merged in, the tran2 TOP 1 query with ORDER BY is
                            ' wrapped in a derived table so it can sit in a UNION ALL. The second
                            ' part adds one masterbundle row with the same date, vchtype and
                            ' mccode filters.
                            ItemRatetempsql = "select * from (select top 1 v145,v146,v147,v151 from tran2 where " & jobworkqtycondition & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & RS1.Fields("code").Value & " and vchtype=2 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & " order by dated desc ) as a "
                            ItemRatetempsql = ItemRatetempsql & " union all "
                            ItemRatetempsql = ItemRatetempsql & "  select top 1 mainqty,altqty,subqty,GrdTag_GrdAmount from masterbundle where " & jobworkqtycondition & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  griditemcode=" & RS1.Fields("code").Value & " and vchtype=2 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                        End If
                        Dim RSR2 As New ADODB.Recordset
                        RSR2 = QueryExecutor.RunSqlQueryReturn(ItemRatetempsql, 1)
                        ' If no line is found, the average rate worked out above is kept, not
                        ' zero. Opening value is used when the rate is zero or not a finite number.
                        If RSR2.RecordCount > 0 Then
                            ' Each row read overwrites the rate, so the last row returned wins.
                            ' Union column names come from the first select, so masterbundle
                            ' mainqty and GrdTag_GrdAmount are read as v145 and v151. For example,
                            ' v151 900 over v145 30 gives a rate of 30.
                            While Not RSR2.EOF
                                If Not IsDBNull(RSR2.Fields("v145").Value) Then
                                    AssteRate1 = CDbl(RSR2.Fields("v151").Value) / CDbl(RSR2.Fields("v145").Value)
                                End If
                                RSR2.MoveNext()
                            End While

                        End If
                        If AssteRate1 <> 0 And Not Double.IsNaN(AssteRate1) And Not Double.IsInfinity(AssteRate1) Then
                            totalvalue = totalopnstk * AssteRate1
                        Else
                            totalvalue = opningvalue
                        End If

                        ' The rate is recomputed from the final value so it matches what is shown.
                        ' With the opening-value fallback and 20 units worth 500, it becomes 25.
                        AssteRate1 = totalvalue / totalopnstk
                        If AssteRate1 < 0 Then AssteRate1 = AssteRate1 * -1
                    ElseIf AssetvalueMethod = 5 Then

                        ' Method 5 values stock at the item's own master1.v31 rate. For example,
                        ' 12.5 × 40 units = 500. With no master row, totalvalue keeps the average
                        ' value.
                        ItemRatetempsql = "select v31 from master1 where code=" & RS1.Fields("code").Value & " "
                        Dim rs10 As New ADODB.Recordset
                        rs10 = QueryExecutor.RunSqlQueryReturn(ItemRatetempsql, 1)
                        If rs10.RecordCount > 0 Then
                            While Not rs10.EOF
                                totalvalue = rs10.Fields("v31").Value * totalopnstk
                                rs10.MoveNext()
                            End While
                        End If
                        AssteRate1 = totalvalue / totalopnstk
                        If AssteRate1 < 0 Then AssteRate1 = AssteRate1 * -1
                    ElseIf AssetvalueMethod = 2 Then
                        If ReportFilters.Item(2) = "N" Then
                            ' Method 2 has the same shape as method 1 but looks for the latest
                            ' vchtype 9 line before the report date.
                            ItemRatetempsql = "select top 1 v145,v146,v147,v151 from tran2 where " & jobworkqtycondition & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & RS1.Fields("code").Value & " and vchtype=9 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & " order by dated desc "
                        Else
                            ItemRatetempsql = "select * from (select top 1 v145,v146,v147,v151 from tran2 where " & jobworkqtycondition & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & RS1.Fields("code").Value & " and vchtype=9 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & "  "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & " order by dated desc ) as a "
                            ItemRatetempsql = ItemRatetempsql & " union all "
                            ItemRatetempsql = ItemRatetempsql & "  select top 1 mainqty,altqty,subqty,GrdTag_GrdAmount from masterbundle where " & jobworkqtycondition & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  griditemcode=" & RS1.Fields("code").Value & " and vchtype=9 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                        End If

                        Dim RSR2 As New ADODB.Recordset
                        RSR2 = QueryExecutor.RunSqlQueryReturn(ItemRatetempsql, 1)
                        If RSR2.RecordCount > 0 Then
                            While Not RSR2.EOF
                                If Not IsDBNull(RSR2.Fields("v145").Value) Then
                                    ' Here the amount is divided by the negated quantity. For
                                    ' example, v151 600 and v145 -20 give 600/20 = 30. A positive
                                    ' v145 gives a negative rate, which makes totalvalue negative
                                    ' at the next step.
                                    AssteRate1 = CDbl(RSR2.Fields("v151").Value) / CDbl(RSR2.Fields("v145").Value * -1)
                                End If
                                RSR2.MoveNext()
                            End While

                        End If
                        ' For example, a rate of 30 on 20 units gives a value of 600. NaN or
                        ' Infinity from a zero quantity falls back to the stored opening value.
                        If AssteRate1 <> 0 And Not Double.IsNaN(AssteRate1) And Not Double.IsInfinity(AssteRate1) Then
                            totalvalue = totalopnstk * AssteRate1
                        Else
                            totalvalue = opningvalue
                        End If
                        AssteRate1 = totalvalue / totalopnstk
                        If AssteRate1 < 0 Then AssteRate1 = AssteRate1 * -1
                    ElseIf AssetvalueMethod = 0 Then

                        If ReportFilters.Item(2) = "N" Then
                            ' Method 0 lists opening rows, each tagged with vchcode 0, together
                            ' with vchtype 2 tran2 lines before the report date, newest voucher
                            ' code first, so opening rows come after the higher codes. The first
                            ' select names the columns, so v1 holds the quantity and v4 the amount
                            ' for every row.
                            ItemRatetempsql = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & RS1.Fields("code").Value & ""
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & "   union all"
                            ItemRatetempsql = ItemRatetempsql & " select  v145,v151,vchcode from tran2 where " & jobworkqtycondition & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & RS1.Fields("code").Value & " and vchtype=2 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & "   ) as v order by vchcode desc"
                        Else
                            ItemRatetempsql = " select * from ( select v1,v4,0 as vchcode from masteropnitem where mastercode1=" & RS1.Fields("code").Value & ""
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & "   union all"
                            ItemRatetempsql = ItemRatetempsql & " select  v145,v151,vchcode from tran2 where " & jobworkqtycondition & " and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  mastercode1=" & RS1.Fields("code").Value & " and vchtype=2 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & ""
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & " union all "
                            ItemRatetempsql = ItemRatetempsql & "  select mainqty,GrdTag_GrdAmount,vchcode from masterbundle where " & jobworkqtycondition & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and  griditemcode=" & RS1.Fields("code").Value & " and vchtype=2 "
                            ItemRatetempsql = ItemRatetempsql & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                            If ReportFilters.Item(3) = "ONE" Then
                                ItemRatetempsql = ItemRatetempsql & " and mccode=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                            ElseIf ReportFilters.Item(3) = "ALL" Then
                                ItemRatetempsql = ItemRatetempsql & " "
                            End If
                            ItemRatetempsql = ItemRatetempsql & " ) as v order by vchcode desc"
                        End If


                        Dim RSR2 As New ADODB.Recordset
                        RSR2 = QueryExecutor.RunSqlQueryReturn(ItemRatetempsql, 1)
                        Dim totalqty As Double
                        Dim totalqty1 As Double
                        totalqty = 0
                        ' totalqty1 is the quantity still to be priced, starting at the stock on
                        ' hand, and totalqty builds up the value. Each row is used whole while it
                        ' leaves quantity over; the row that uses up the remainder is pro-rated
                        ' and ends the walk.
                        totalqty1 = totalopnstk
                        If RSR2.RecordCount > 0 Then
                            While Not RSR2.EOF
                                ' Worked case with 10 units on hand and rows (4, 40) then (8, 96):
                                ' 10 - 4 = 6 > 0, so 6 units remain and the value is 40. Then 6 -
                                ' 8 ≤ 0, so the value becomes 40 + (96/8) × 6 = 112, a rate of
                                ' 11.2.
                                If totalqty1 - CDbl(RSR2.Fields("v1").Value) > 0 Then
                                    totalqty1 = totalqty1 - CDbl(RSR2.Fields("v1").Value)
                                    totalqty = totalqty + CDbl(RSR2.Fields("v4").Value)
                                Else
                                    totalqty = totalqty + ((CDbl(RSR2.Fields("v4").Value) / CDbl(RSR2.Fields("v1").Value)) * totalqty1)
                                    Exit While
                                End If
                                RSR2.MoveNext()
                            End While
                        End If
                        ' If the rows run out before the remainder reaches zero, the value is the
                        ' sum of every amount read. With no rows at all it is 0, which gives a
                        ' rate of 0.
                        totalvalue = totalqty
                        AssteRate1 = totalvalue / totalopnstk
                        If AssteRate1 < 0 Then AssteRate1 = AssteRate1 * -1

                    ElseIf AssetvalueMethod = 3 Then
                        Dim ItemRateGrouptempsql As String

                        ' Method 3 goes over the type-11 masters with b1 = -1, or only the filter
                        ' 4 code under "ONE", and builds the item value from the costing value of
                        ' each one.
                        ItemRateGrouptempsql = "select code from master1 as m where m.mastertype=11 and m.b1=-1"


                        If ReportFilters.Item(3) = "ONE" Then
                            ItemRateGrouptempsql = ItemRateGrouptempsql & " and code=" & MasterData.MasterName2Code(ReportFilters(4), 11, 0) & " "
                        ElseIf ReportFilters.Item(3) = "ALL" Then
                            ItemRateGrouptempsql = ItemRateGrouptempsql & " "
                        End If

                        Dim RSR2 As New ADODB.Recordset
                        RSR2 = QueryExecutor.RunSqlQueryReturn(ItemRateGrouptempsql, 1)
                        Dim ItemGroupValue As Double
                        Dim opnmainqtyingrop As Double
                        Dim totalopnstkinGoup As Double
                        Dim AvgItemRate As Double

                        ItemGroupValue = 0
                        opnmainqtyingrop = 0
                        totalopnstkinGoup = 0

                        Dim TmpgrpCode As Long

                        ' -1 cannot match an item code read from the database, so the first pass
                        ' starts the sum afresh instead of adding to a value left from an earlier
                        ' item.
                        TmpgrpCode = -1
                        If RSR2.RecordCount > 0 Then
                            While Not RSR2.EOF
                                Dim Tmpselcetdqury As String
                                If ReportFilters.Item(2) = "N" Then
                                    Tmpselcetdqury = "select * from ( select v1,v4,0 as vchcode,0 as vchtype," & CompanyDate(OpnStkDate, 0, False) & " as dated from masteropnitem where mastercode2 = " & RSR2.Fields("code").Value & " and mastercode1=" & RS1.Fields("code").Value & " "
                                    Tmpselcetdqury = Tmpselcetdqury & " union all "
                                    Tmpselcetdqury = Tmpselcetdqury & "  select  v145,v151,vchcode,vchtype,dated from tran2 where type<>4 and mastercode2 = " & RSR2.Fields("code").Value & " and " & jobworkqtycondition & " and mastercode1=" & RS1.Fields("code").Value & "  "
                                    Tmpselcetdqury = Tmpselcetdqury & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                                    Tmpselcetdqury = Tmpselcetdqury & "  ) as v order by dated,vchtype,vchcode  "
                                Else
                                    Tmpselcetdqury = "select * from (  select v1,v4,0 as vchcode,0 as vchtype," & CompanyDate(OpnStkDate, 0, False) & " as dated from masteropnitem where mastercode2 = " & RSR2.Fields("code").Value & " and mastercode1=" & RS1.Fields("code").Value & " "
                                    Tmpselcetdqury = Tmpselcetdqury & " union all "
                                    Tmpselcetdqury = Tmpselcetdqury & "  select  v145,v151,vchcode,vchtype,dated from tran2 where type<>4 and mastercode2 = " & RSR2.Fields("code").Value & " and " & jobworkqtycondition & " and mastercode1=" & RS1.Fields("code").Value & "  "
                                    Tmpselcetdqury = Tmpselcetdqury & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                                    Tmpselcetdqury = Tmpselcetdqury & " union all "
                                    Tmpselcetdqury = Tmpselcetdqury & "  select mainqty,GrdTag_GrdAmount,vchcode,vchtype,dated from masterbundle where mccode = " & RSR2.Fields("code").Value & " and " & jobworkqtycondition & " and vchcode in(select vchcode from tran2 as t where t.rectype<>16 and t.trantype=1) and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)) and griditemcode=" & RS1.Fields("code").Value & " "
                                    Tmpselcetdqury = Tmpselcetdqury & " and dated < " & CompanyDate(CDate(ReportFilters.Item(0)), 0, False) & " "
                                    Tmpselcetdqury = Tmpselcetdqury & "  ) as v order by dated,vchtype,vchcode  "
                                End If

                                Dim RSR3 As New ADODB.Recordset
                                RSR3 = QueryExecutor.RunSqlQueryReturn(Tmpselcetdqury, 1)

                                opnmainqtyingrop = 0
                                totalopnstkinGoup = 0
                                While Not RSR3.EOF
                                    If RSR3.Fields("v1").Value < 0 Then
                                        If RSR3.Fields("vchtype").Value = 9 Or RSR3.Fields("vchtype").Value = 10 Or RSR3.Fields("vchtype").Value = 11 Or RSR3.Fields("vchtype").Value = 5 Then
                                            totalopnstkinGoup = opnmainqtyingrop + RSR3.Fields("v1").Value
                                            opnmainqtyingrop = opnmainqtyingrop + RSR3.Fields("v1").Value
                                        Else
                                            opnmainqtyingrop = opnmainqtyingrop + RSR3.Fields("v1").Value
                                        End If

                                    Else
                                        If RSR3.Fields("vchtype").Value = 9 Or RSR3.Fields("vchtype").Value = 10 Or RSR3.Fields("vchtype").Value = 11 Then
                                            totalopnstkinGoup = opnmainqtyingrop + RSR3.Fields("v1").Value
                                            opnmainqtyingrop = opnmainqtyingrop + RSR3.Fields("v1").Value
                                        Else
                                            opnmainqtyingrop = opnmainqtyingrop + RSR3.Fields("v1").Value
                                            ItemGroupValue = ItemGroupValue + RSR3.Fields("v4").Value
                                        End If

                                    End If
                                    RSR3.MoveNext()
                                End While
                                Dim ItemCostDate As String
                                ' The costing date is the day before the report date. Under
                                ' Comp_AD it is converted with CompanyBSDate from its string form;
                                ' otherwise the Date is stored in the String as is.
                                If AppGlobals.Comp_CompanyDateType = Comp_AD Then
                                    ItemCostDate = CompanyBSDate(CStr(tempdate))
                                Else
                                    ItemCostDate = tempdate
                                End If
                                ItemGroupValue = MasterData.ItemCostingValue(RS1.Fields("code").Value, RSR2.Fields("code").Value, ItemCostDate)
                                ' After the first pass TmpgrpCode equals the item code, so each
                                ' later code adds its costing value. For example, 300 and 200 give
                                ' totalvalue 500, and on 20 units that is a rate of 25.
                                If TmpgrpCode <> RS1.Fields("code").Value Then
                                    AvgItemRate = ItemGroupValue
                                Else
                                    AvgItemRate = AvgItemRate + ItemGroupValue
                                End If
                                totalvalue = AvgItemRate
                                TmpgrpCode = RS1.Fields("code").Value
                                RSR2.MoveNext()
                            End While
                        End If
                        ' With no type-11 masters found, totalvalue keeps the average value from
                        ' before.
                        AssteRate1 = totalvalue / totalopnstk
                        If AssteRate1 < 0 Then AssteRate1 = AssteRate1 * -1
                    End If
                End If

                ' Filter 5 "N" shows an item only when its quantity is non-zero; the Else branch
                ' adds every item, zero rows included.
                If ReportFilters.Item(5) = "N" Then
                    If totalopnstk <> 0 Then


                        Mylist(0) = RS1.Fields("ItemName").Value
                        Mylist(1) = "Item"

                        Mylist(2) = ToDisplay2(totalopnstk, 2)
                        ' A blank footer slot is set to 0 first so that CDbl has a number to
                        ' parse. Slot 2 sums quantities and slot 4 values, each re-parsed from its
                        ' display text on every row. For example, "" becomes 0, then 0 + 12.5 is
                        ' stored as ToDisplay2(12.5, 2).
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = ToDisplay2(CDbl(Throw_Total_Footer(2)) + totalopnstk, 2)

                        Mylist(3) = RS1.Fields("mainUnit").Value
                        Mylist(4) = ToDisplay2(totalvalue, 2)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                        Throw_Total_Footer(4) = ToDisplay2(CDbl(Throw_Total_Footer(4)) + totalvalue, 2)

                        Listrow = New ListViewItem(Mylist)
                        If ReportFilters.Item(3) = "ALL" Then
                            ' The item tag is positional: report name, item name, the scope "ALL"
                            ' with a blank scope name, the books-from date, the report date, fixed
                            ' flags, then filters 6 and 2. The "ONE" form differs only in carrying
                            ' the filter 4 name.
                            Listrow.Tag = "StockLedgerItemWise;" & RS1.Fields("ItemName").Value & ";ALL;" & "" & ";" & "" & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(0) & ";Name;Y;N;N;" & ReportFilters.Item(6) & ";N;" & ReportFilters.Item(2) & ";N;N;N;N;N;"
                        Else
                            Listrow.Tag = "StockLedgerItemWise;" & RS1.Fields("ItemName").Value & ";ONE;" & "" & ";" & ReportFilters.Item(4) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(0) & ";Name;Y;N;N;" & ReportFilters.Item(6) & ";N;" & ReportFilters.Item(2) & ";N;N;N;N;N;"
                        End If

                        MastList.Items.Add(Listrow)
                    End If
                Else
                    ' The same row building as above, run without the zero-quantity check.
                    Mylist(0) = RS1.Fields("ItemName").Value
                    Mylist(1) = "Item"

                    Mylist(2) = ToDisplay2(totalopnstk, 2)
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = ToDisplay2(CDbl(Throw_Total_Footer(2)) + totalopnstk, 2)

                    Mylist(3) = RS1.Fields("mainUnit").Value
                    Mylist(4) = ToDisplay2(totalvalue, 2)
                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                    Throw_Total_Footer(4) = ToDisplay2(CDbl(Throw_Total_Footer(4)) + totalvalue, 2)

                    Listrow = New ListViewItem(Mylist)
                    If ReportFilters.Item(3) = "ALL" Then
                        Listrow.Tag = "StockLedgerItemWise;" & RS1.Fields("ItemName").Value & ";ALL;" & "" & ";" & "" & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(0) & ";Name;Y;N;N;" & ReportFilters.Item(6) & ";N;" & ReportFilters.Item(2) & ";N;N;N;N;N;"
                    Else
                        Listrow.Tag = "StockLedgerItemWise;" & RS1.Fields("ItemName").Value & ";ONE;" & "" & ";" & ReportFilters.Item(4) & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(0) & ";Name;Y;N;N;" & ReportFilters.Item(6) & ";N;" & ReportFilters.Item(2) & ";N;N;N;N;N;"
                    End If
                    MastList.Items.Add(Listrow)
                End If
                RS1.MoveNext()
            End While
        End If
' Both the abort jump and normal completion arrive here. The two flags are left True and the
' progress bar is hidden; DoEvents then lets the form process pending messages so the change is
' drawn at once.
exithandler:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
