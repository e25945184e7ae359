' Builds a detail report of pending quantities for one item's vchitemref rows with rectype 41 and
' loads it into a ListView. It adds one column per configured item parameter and one or more
' five-column unit groups. The public method first sets the headers. Then, for each
' parameterconfig row found for the item, it adds the columns, runs a four-part UNION ALL query
' (method 1 or 2, each with v6 1 or 2) and turns each result row into a string array whose
' positions match the column order. Footer totals build up in the caller's Throw_Total_Footer at
' those same positions.
Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item name; 1 and 8 are the v4 and v5 filter
    ''' values; 2 and 3 are the from and to dates; 4 is the master1 column used for names; 5 is the
    ''' unit mode ("All", "Both", "Main", "Alternate" or "Sub"); 6 is "Due" to filter on duedate
    ''' instead of dated; 7 is the vchno whose refcodes are listed; and 9 is "Y" to add a tracking
    ''' column. ReportReload is ByRef, so the value set here is still there on the caller's next
    ''' call.
    ''' </summary>
    Public Sub loadPendingOneStockTransferReportParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comparing AppGlobals.Comp_CompanyDateType with this constant decides, for both the
        ' header and each row's date cell, whether dates go through MastrMix2PrintFormat or are
        ' formatted with the dd-MM-yyyy pattern.
        Const CompanyDateType_DOTNET As String = CompanyDateTypeAD
        ' One-based position of the current result row. It is used only to compute the progress
        ' bar percentage and is reset before each pass over a result set.
        Dim tmpsrno As Long
        ' When the refresh box is ticked and an earlier call has already set ReportReload, the
        ' method skips all clearing and querying and jumps to EndReport. EndReport still applies
        ' the list view settings, hides the progress bar and sets the flags, and the rows already
        ' in the list stay as they were.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar show on screen before control jumps to the
            ' shared finish.
            Application.DoEvents()
            GoTo EndReport
        End If
        ' This is set before any work starts, so a later call with RefreshReport ticked takes the
        ' early exit above. Nothing in this method sets it back to False.
        ReportReload = True
        LableHading.Text = "Stock Transfer Pendency Details with Parameters"
        ' Both items and columns are cleared because the column set depends on the filters and on
        ' the parameter configuration. The row arrays built later are positional, matched against
        ' exactly the columns added below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        ' Repaints the emptied list before the database work starts.
        MastList.Refresh()
        ' Throw_Total_Footer is handed over here before the row loop. That loop adds each row's
        ' quantity onto whatever non-blank value already sits in a footer slot, so the slots must
        ' be in their starting state by this point.
        clearheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        clearheading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The item name in ReportFilters(0) is turned into a master code, then into its parent
        ' group code, and that group's settings are loaded. Only ParameterConfigType is read from
        ' the result, to choose which parameterconfig query runs below.
        Dim masterGroupUDT As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(0), 6, 0)))
        ' Str holds only the parameterconfig query; the report query itself is assembled
        ' separately in query.
        Dim Str As String
        ' With ParameterConfigType 0 the parameterconfig query is pinned to itemgrpcode -1.
        ' Otherwise it takes the configuration of the item's parent group from master1. Either way
        ' it returns numberofparameter and the captions p1 to p5.
        If masterGroupUDT.ParameterConfigType = 0 Then
            Str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            Str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")"
        End If
        ' The new Recordset created here is replaced by the one RunSqlQueryReturn returns on the
        ' next line.
        Dim PVrs As ADODB.Recordset = New ADODB.Recordset
        ' The recordset returned here drives the outer loop. Its current row is also read inside
        ' the inner loop, to decide how many parameter cells each report row gets, so it must not
        ' be advanced until all detail rows for this pass are done.
        PVrs = QueryExecutor.RunSqlQueryReturn(Str, 1)
        ' The whole column build, query and row fill runs once per parameterconfig row. If the
        ' query returns no row, the body never runs: the list is left with no columns and no
        ' items, and control falls through to EndReport.
        While PVrs.EOF = False
            ' The fixed columns are Date, Ref. No., the optional Tracking. No., W.O. No. and Vch.
            ' Type. The row loop fills cells in this same order (dated, refno, t1, vchno, voucher
            ' type short name), so any column added or moved here must be matched there.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The tracking column exists only when ReportFilters(9) is exactly "Y". The row loop
            ' checks the same filter before writing t1, which keeps all later cells aligned with
            ' their headers.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            ' Adds one column per configured parameter, titled P1 to P5 with the caption from the
            ' config row in brackets. For example, numberofparameter 2 with p1 "A" and p2 "B"
            ' gives "P1(A)" and "P2(B)". A count outside 1 to 5 adds no parameter columns, and the
            ' row loop then writes no parameter cells either.
            If PVrs.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1" & "(" & PVrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf PVrs.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1" & "(" & PVrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & PVrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf PVrs.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1" & "(" & PVrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & PVrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & PVrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf PVrs.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1" & "(" & PVrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & PVrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & PVrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4" & "(" & PVrs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf PVrs.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1" & "(" & PVrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2" & "(" & PVrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3" & "(" & PVrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4" & "(" & PVrs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5" & "(" & PVrs.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' Each unit group is five columns: the unit name, then Generated Qty, Consumed Qty,
            ' Adj. Qty and Pending Qty. "All" gives three groups (main, alternate, sub), fifteen
            ' unit columns in total.
            If ReportFilters(5) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Both" Then

                ' In "Both" mode the groups follow the inventory settings. AltUnit adds main plus
                ' alternate, and SubUnit adds main plus sub. With both settings on, the main group
                ' appears twice and there are twenty unit columns; the row fill repeats this exact
                ' pattern.
                If InventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If

                If InventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode, including "Main", "Alternate" and "Sub", gets a single
                ' five-column group headed Unit. The query then returns the generic fields opqty,
                ' qty1, recqty1, clqty and unit for it.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If
            ' Called once all columns for this pass have been added, with the report's key string
            ' and the list.
            FillColumnHeader("PendingOneStockTransferReportParadet", MastList)

            ' The header shows the from and to dates from ReportFilters(2) and (3). Both go
            ' through CDate, so a filter value that is not a valid date string makes CDate throw
            ' at this point.
            If ((AppGlobals.Comp_CompanyDateType = CompanyDateType_DOTNET)) Then
                Lbl_Header2.Text = "Date From : " & MastrMix2PrintFormat(CDate(ReportFilters(2))) & " To : " & MastrMix2PrintFormat(CDate(ReportFilters(3)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            ' The Item Name header repeats ReportFilters(0) as given. Lbl_Header3 and Lbl_Header5
            ' are not set anywhere in this method.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
            Dim Qur As String
            Dim Qur1 As String
            ' Qur and Qur1 carry the same date window: on duedate when ReportFilters(6) is "Due",
            ' otherwise on dated, plus t3 = '1'. Qur is for the correlated subqueries (alias ip)
            ' and also ties each sum to the outer row's five parameter values, so every sum is per
            ' parameter combination. Qur1 applies the window to the outer vchitemref rows.
            If ReportFilters(6) = "Due" Then
                Qur = " and ip.t3='1' and ip.duedate>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and ip.duedate<=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
                Qur1 = " and t3='1' and duedate>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and duedate<=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
            Else
                Qur = " and ip.t3='1' and ip.dated>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
                Qur1 = " and t3='1' and dated>=" & FormatDateTime(CDate(ReportFilters(2)), 0, False) & " and dated<=" & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
            End If
            ' Holds 41 slots, indexes 0 to 40. The highest index any row writes is 29: five fixed
            ' cells with tracking on (0 to 4), five parameter cells (5 to 9) and four five-column
            ' unit groups in "Both" mode (10 to 29).
            Dim Throw_Total(40) As String
            Dim VchCode As Long = -1
            Dim Vchno As String = ""
            ' The name column chosen in ReportFilters(4) is bracketed by SqlColumnName before it
            ' is spliced into the subqueries that fetch pname (for mccode) and Iname (for
            ' itemcode) in all four parts.
            Dim NameColumn As String = SqlColumnName(ReportFilters(4))
            ' V4Filter and V5Filter come from ReportFilters(1) and (8) through SqlNumber. They are
            ' spliced into each part's outer filter and into its refcode subquery, so both the
            ' listed rows and the references they are drawn from share the same v4 and v5.
            Dim V4Filter As String = SqlNumber(ReportFilters(1))
            Dim V5Filter As String = SqlNumber(ReportFilters(8))
            ' Each of the four UNION ALL parts starts with this same list of plain columns and
            ' lookups (series from tran1, pname and Iname from master1), wrapped in select * from
            ' (...) as v. UNION ALL pairs columns by position, so all four parts must produce the
            ' same columns in the same order for the chosen unit mode.
            Dim query As String = "select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,para1,para2,para3,para4,para5,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameColumn & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"


            ' In the first part (method 1, v6 1) each unit gets a set of columns. The op sum takes
            ' rows with vchtype 0, the qty1 sum takes rows with any other vchtype and method 1,
            ' and the rec and cl columns are fixed zeros. Every sum is matched to the outer row on
            ' itemcode, vchcode, refcode, v4 and v5, plus the Qur window and parameters.
            If ReportFilters(5) = "All" Then
                ' mqty1 is the figure the row fill later shows in the main group's Generated or
                ' Consumed cell. mopqty is summed over the same scope but for vchtype 0 rows only.
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1)as mopqty,"
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as mqty1,"
                ' These fixed zeros keep this part's column list the same shape as the method 2
                ' parts, where these positions hold real sums.
                query = query & " 0 as recmqty1, 0 as mclqty,"
                ' The unit name is a nested lookup: the item's master1 row with mastertype 6
                ' supplies field v1, and that code is looked up in master1 again for its name. The
                ' alternate and sub units use fields v4 and v8 the same way.
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                query = query & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as aopqty,"
                query = query & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as aqty1,"
                query = query & " 0 as recaqty1, 0 as aclqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                query = query & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as sopqty,"
                query = query & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as sqty1,"
                query = query & " 0 as recsqty1, 0 as sclqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Both" Then
                If InventorySettings.AltUnit = True Then
                    query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1)as mopqty,"
                    query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as mqty1,"
                    query = query & " 0 as recmqty1, 0 as mclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    query = query & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as aopqty,"
                    query = query & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as aqty1,"
                    query = query & " 0 as recaqty1, 0 as aclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                End If
                If InventorySettings.SubUnit = True Then
                    If InventorySettings.AltUnit = True Then
                        ' AltUnit already emitted the main and alternate fields, so only a
                        ' separator is needed before the sub-unit fields.
                        query = query & ", "
                    Else
                        ' Without AltUnit the main fields are written here instead, because the
                        ' row fill reads mqty1, mclqty and munit for the main group under SubUnit
                        ' as well.
                        query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1)as mopqty,"
                        query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as mqty1,"
                        query = query & " 0 as recmqty1, 0 as mclqty,"
                        query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    End If
                    query = query & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as sopqty,"
                    query = query & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as sqty1,"
                    query = query & " 0 as recsqty1, 0 as sclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' The single-unit modes use the generic field names opqty, qty1, recqty1, clqty
                ' and unit. Only the summed column changes: mainqty for "Main", altqty for
                ' "Alternate" and subqty for "Sub". The unit name comes from the item's master1
                ' field v1, v4 or v8 respectively.
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as opqty,"
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as qty1,"
                query = query & " 0 as recqty1, 0 as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                query = query & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as opqty,"
                query = query & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as qty1,"
                query = query & " 0 as recqty1, 0 as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

            ElseIf ReportFilters(5) = "Sub" Then
                query = query & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1)as opqty,"
                query = query & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as qty1,"
                query = query & " 0 as recqty1, 0 as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' Amount sums follow the same split as the quantities: opamt covers vchtype 0 rows and
            ' amt covers other vchtypes with method 1.
            query = query & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1 ) as opamt "
            query = query & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=1) as amt"
            ' recamt and clamt are fixed zeros in the method 1 parts; the method 2 parts fill them
            ' with real sums.
            query = query & ",0 as recamt"
            query = query & ",0 as clamt"

            ' The outer filter keeps method 1, v6 1 rows inside the date window with the chosen v4
            ' and v5. It also keeps only refcodes that appear on some row whose vchno equals
            ' ReportFilters(7). Single quotes in that value are doubled, so A'1 becomes 'A''1' and
            ' the string literal stays closed.
            query = query & "  from vchitemref where method=1 and rectype in (" & 41 & ")" & Qur1 & " and v6=1 and v4=" & V4Filter & " and v5=" & V5Filter & " and refcode in(select refcode from vchitemref as v where v.vchno='" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and v.rectype in (" & 41 & ") and v.v6=1 and v.v4=" & V4Filter & " and v.v5=" & V5Filter & " )"

            ' itemcode is resolved from ReportFilters(0) through MasterData.MasterName2Code with
            ' the same arguments in each part, so all four parts cover one item.
            query = query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' Grouping on all plain columns leaves one output row per distinct combination of
            ' them, including itemsrno and all five parameters. The correlated subqueries do the
            ' actual summing.
            query = query & " group by itemcode,para1,para2,para3,para4,para5,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v"
            ' UNION ALL keeps every row as is; the parts never overlap because each fixes a
            ' different pair of method and v6.
            query = query & " union all "

            ' The second part is identical to the first except that every subquery and the outer
            ' filter use v6 2. Its rows therefore land in the Consumed Qty cell of the row fill
            ' rather than Generated Qty.
            query = query & " select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,para1,para2,para3,para4,para5,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameColumn & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            If ReportFilters(5) = "All" Then
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2)as mopqty,"
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as mqty1,"
                query = query & " 0 as recmqty1, 0 as mclqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                query = query & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as aopqty,"
                query = query & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as aqty1,"
                query = query & " 0 as recaqty1, 0 as aclqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                query = query & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as sopqty,"
                query = query & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as sqty1,"
                query = query & " 0 as recsqty1, 0 as sclqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Both" Then
                If InventorySettings.AltUnit = True Then
                    query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2)as mopqty,"
                    query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as mqty1,"
                    query = query & " 0 as recmqty1, 0 as mclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    query = query & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as aopqty,"
                    query = query & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as aqty1,"
                    query = query & " 0 as recaqty1, 0 as aclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                End If
                If InventorySettings.SubUnit = True Then
                    If InventorySettings.AltUnit = True Then
                        query = query & ", "
                    Else
                        query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2)as mopqty,"
                        query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as mqty1,"
                        query = query & " 0 as recmqty1, 0 as mclqty,"
                        query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    End If
                    query = query & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as sopqty,"
                    query = query & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as sqty1,"
                    query = query & " 0 as recsqty1, 0 as sclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                End If
            ElseIf ReportFilters(5) = "Main" Then
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as opqty,"
                query = query & " (select sum(mainqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as qty1,"
                query = query & " 0 as recqty1, 0 as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                query = query & " (select sum(altqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as opqty,"
                query = query & " (select sum(altqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as qty1,"
                query = query & " 0 as recqty1, 0 as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "

            ElseIf ReportFilters(5) = "Sub" Then
                query = query & "(select sum(subqty) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2)as opqty,"
                query = query & " (select sum(subqty) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as qty1,"
                query = query & " 0 as recqty1, 0 as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            query = query & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2 ) as opamt "
            query = query & ",(select sum(amount) from vchitemref as ip where ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=1" & Qur & " and ip.v6=2) as amt"
            query = query & ",0 as recamt,0 as clamt"

            ' Same as the first part's filter but with v6 2, both outside and in the refcode
            ' subquery. A reference listed here must therefore have a v6 2 row carrying the chosen
            ' vchno.
            query = query & "  from vchitemref where method=1 and rectype in (" & 41 & ")" & Qur1 & " and v6=2 and v4=" & V4Filter & " and v5=" & V5Filter & " and refcode in(select refcode from vchitemref as v where v.vchno='" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and v.rectype in (" & 41 & ") and v.v6=2 and v.v4=" & V4Filter & " and v.v5=" & V5Filter & " )"

            query = query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            query = query & " group by itemcode,para1,para2,para3,para4,para5,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v"
            query = query & " union all "

            ' The third part takes method 2 rows with v6 1. Here the op and qty1 positions are
            ' fixed zeros, and the real sums are the rec quantity (same voucher, vchtype other
            ' than 0, method 2) and the cl quantity.
            query = query & " select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,para1,para2,para3,para4,para5,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameColumn & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            If ReportFilters(5) = "All" Then
                ' Because mqty1 is the literal 0 rather than null here, "All" and "Both" mode
                ' still write the unit and a formatted zero into the Generated or Consumed cell
                ' for these rows, adding nothing to the footer.
                query = query & " 0 as mopqty, 0 as mqty1,"
                ' recmqty1 is tied to the outer row's vchcode and limited to non-zero vchtype and
                ' method 2, matching the outer filter of this part.
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recmqty1,"
                ' The cl sums differ from every other sum: they are not limited by vchcode,
                ' vchtype or method. They total every rectype 41 row for the same item, refcode,
                ' v4, v5 and v6 within the date window and parameters, whichever voucher it sits
                ' on.
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as mclqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                query = query & " 0 as aopqty,0 as aqty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recaqty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as aclqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                query = query & "0 as sopqty, 0 as sqty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recsqty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as sclqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Both" Then
                If InventorySettings.AltUnit = True Then
                    query = query & " 0 as mopqty,0 as mqty1,"
                    query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recmqty1,"
                    query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as mclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    query = query & " 0 as aopqty,0 as aqty1,"
                    query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recaqty1,"
                    query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as aclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                End If
                If InventorySettings.SubUnit = True Then
                    If InventorySettings.AltUnit = True Then
                        query = query & ", "
                    Else
                        query = query & " 0 as mopqty,0 as mqty1,"
                        query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recmqty1,"
                        query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as mclqty,"
                        query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    End If
                    query = query & "0 as sopqty,0 as sqty1,"
                    query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recsqty1,"
                    query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as sclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' The single-unit modes keep the same split under generic names: recqty1 is
                ' limited to the same voucher, while clqty spans the whole reference.
                query = query & " 0 as opqty,0 as qty1,"
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recqty1,"
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1) as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                query = query & " 0 as opqty,0 as qty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recqty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1) as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Sub" Then
                query = query & "0 as opqty,0 as qty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recqty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=1) as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' Amounts mirror the quantities in the method 2 parts: opamt and amt are zero, recamt
            ' is limited to the same voucher with method 2, and clamt spans the whole reference
            ' like clqty.
            query = query & ",0 as opamt "
            query = query & ",0 as amt"
            query = query & ",(select sum(amount) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=1)as recamt"
            query = query & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=1) as clamt"

            ' Same outer filter as the first part but for method 2 with v6 1. The refcode subquery
            ' still only needs a row with the chosen vchno and v6 1, whatever its method.
            query = query & "  from vchitemref where method=2 and rectype in (" & 41 & ")" & Qur1 & " and v6=1 and v4=" & V4Filter & " and v5=" & V5Filter & " and refcode in(select refcode from vchitemref as v where v.vchno='" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and v.rectype in (" & 41 & ") and v.v6=1 and v.v4=" & V4Filter & " and v.v5=" & V5Filter & " )"

            query = query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""

            query = query & " group by itemcode,para1,para2,para3,para4,para5,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v"
            query = query & " union all "

            ' The fourth part is method 2 with v6 2 and is otherwise built exactly like the third.
            query = query & " select * from(select dated,vchno,refno,refcode,method,itemsrno,v4,v5,t1,v6,duedate,itemcode,para1,para2,para3,para4,para5,bincode,mccode,vchcode,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & NameColumn & " from master1 as m where m.code=vchitemref.mccode) as pname,(select " & NameColumn & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            If ReportFilters(5) = "All" Then
                query = query & " 0 as mopqty, 0 as mqty1,"
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recmqty1,"
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as mclqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                query = query & " 0 as aopqty,0 as aqty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recaqty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as aclqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                query = query & "0 as sopqty,0 as sqty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recsqty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as sclqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(5) = "Both" Then
                If InventorySettings.AltUnit = True Then
                    query = query & " 0 as mopqty,0 as mqty1,"
                    query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recmqty1,"
                    query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as mclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    query = query & " 0 as aopqty,0 as aqty1,"
                    query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recaqty1,"
                    query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as aclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit "
                End If
                If InventorySettings.SubUnit = True Then
                    If InventorySettings.AltUnit = True Then
                        query = query & ", "
                    Else
                        query = query & " 0 as mopqty,0 as mqty1,"
                        query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recmqty1,"
                        query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as mclqty,"
                        query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                    End If
                    query = query & "0 as sopqty,0 as sqty1,"
                    query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recsqty1,"
                    query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as sclqty,"
                    query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
                End If
            ElseIf ReportFilters(5) = "Main" Then
                query = query & " 0 as opqty,0 as qty1,"
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recqty1,"
                query = query & " (select sum(mainqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2) as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Alternate" Then
                query = query & " 0 as opqty,0 as qty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recqty1,"
                query = query & " (select sum(altqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2) as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(5) = "Sub" Then
                query = query & "0 as opqty,0 as qty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recqty1,"
                query = query & " (select sum(subqty) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 " & Qur & " and ip.v6=2) as clqty,"
                query = query & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            query = query & ",0 as opamt "
            query = query & ",0 as amt"
            ' For v6 2 rows the recamt sum is again limited to the outer row's voucher, and clamt
            ' below to the reference.
            query = query & ",(select sum(amount) from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.vchcode=vchitemref.vchcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5 and ip.vchtype<>0   and ip.method=2 " & Qur & " and ip.v6=2)as recamt"
            query = query & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in (" & 41 & ") and ip.itemcode=vchitemref.itemcode and ip.refcode=vchitemref.refcode and ip.v4=vchitemref.v4 and ip.v5=vchitemref.v5" & Qur & " and ip.v6=2) as clamt"

            query = query & "  from vchitemref where method=2 and rectype in (" & 41 & ")" & Qur1 & " and v6=2 and v4=" & V4Filter & " and v5=" & V5Filter & " and refcode in(select refcode from vchitemref as v where v.vchno='" & "" & Replace(CStr(ReportFilters(7)), "'", "''") & "" & "'" & " and v.rectype in (" & 41 & ") and v.v6=2 and v.v4=" & V4Filter & " and v.v5=" & V5Filter & " )"

            ' Restricts this last part to the same item code as the other three.
            query = query & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""
            ' The ORDER BY applies to the whole union, so rows from all four parts are interleaved
            ' by dated, then refno, refcode, method (1 before 2), vchcode and itemsrno.
            query = query & " group by itemcode,para1,para2,para3,para4,para5,vchcode,vchno,refno,refcode,method,vchtype,duedate,v4,v5,t1,v6,dated,bincode,itemsrno,mccode) as v order by dated,refno,refcode,method,vchcode,itemsrno"
            Dim ApparelQty As Double = 0
            Dim ApparelQty1 As Double = 0

            Dim PVrs2 As ADODB.Recordset = New ADODB.Recordset
            ' Runs the assembled query. The RecordCount of this recordset is the denominator for
            ' the progress bar below.
            PVrs2 = QueryExecutor.RunSqlQueryReturn(query, 1)
            ' Restarts the row counter for each parameterconfig pass, so the bar restarts from the
            ' beginning on every pass.
            tmpsrno = 1
            While PVrs2.EOF = False
                ' Checked before each row. When AppGlobals.reportAbort is True, the remaining rows
                ' and any further config rows are skipped and control goes to EndReport. This
                ' method itself only ever sets the flag to True, never False.
                If AppGlobals.reportAbort = True Then GoTo EndReport
                ' Worked example: with 50 rows, the first row sets the bar to 1/50*100 = 2 and the
                ' fiftieth sets it to 100. tmpsrno is incremented only after the value is set.
                PrgressBar.Value = (tmpsrno / PVrs2.RecordCount) * 100
                tmpsrno = tmpsrno + 1
                ' Slots 0 to 37 are blanked for every row, so no cell from the previous row
                ' survives in a position this row leaves unwritten. Slots above 37 are never
                ' written by any path.
                Throw_Total(0) = ""
                Throw_Total(1) = ""
                Throw_Total(2) = ""
                Throw_Total(3) = ""
                Throw_Total(4) = ""
                Throw_Total(5) = ""
                Throw_Total(6) = ""
                Throw_Total(7) = ""
                Throw_Total(8) = ""
                Throw_Total(9) = ""
                Throw_Total(10) = ""
                Throw_Total(11) = ""
                Throw_Total(12) = ""
                Throw_Total(13) = ""
                Throw_Total(14) = ""
                Throw_Total(15) = ""
                Throw_Total(16) = ""
                Throw_Total(17) = ""
                Throw_Total(18) = ""
                Throw_Total(19) = ""
                Throw_Total(20) = ""
                Throw_Total(21) = ""
                Throw_Total(22) = ""
                Throw_Total(23) = ""
                Throw_Total(24) = ""
                Throw_Total(25) = ""
                Throw_Total(26) = ""
                Throw_Total(27) = ""
                Throw_Total(28) = ""
                Throw_Total(29) = ""
                Throw_Total(30) = ""
                Throw_Total(31) = ""
                Throw_Total(32) = ""
                Throw_Total(33) = ""
                Throw_Total(34) = ""
                Throw_Total(35) = ""
                Throw_Total(36) = ""
                Throw_Total(37) = ""
                ' q is the cell cursor. Every branch below writes one cell and then advances q,
                ' blanks included, so q always equals the index of the column being filled and of
                ' its footer slot.
                Dim q As Integer = 0
                ' ApparelQty1 takes mqty1 in "All" or "Both" mode and qty1 otherwise, with a
                ' database null read as 0. Only the single-unit branch further down uses it.
                If ReportFilters(5) = "All" Or ReportFilters(5) = "Both" Then
                    ' mqty1 is null when no vchitemref row matches its sum. In the method 2 parts
                    ' it is the literal 0 instead.
                    If IsDBNull(PVrs2.Fields("mqty1").Value) = True Then
                        ApparelQty1 = 0
                    Else
                        ApparelQty1 = PVrs2.Fields("mqty1").Value
                    End If
                Else
                    If IsDBNull(PVrs2.Fields("qty1").Value) = True Then
                        ApparelQty1 = 0
                    Else
                        ApparelQty1 = PVrs2.Fields("qty1").Value
                    End If
                End If
                ApparelQty = 0
                If ReportFilters(5) = "All" Or ReportFilters(5) = "Both" Then
                    If IsDBNull(PVrs2.Fields("mclqty").Value) = True Then
                        ApparelQty = 0
                    Else
                        ApparelQty = PVrs2.Fields("mclqty").Value
                    End If
                Else
                    If IsDBNull(PVrs2.Fields("clqty").Value) = True Then
                        ApparelQty = 0
                    Else
                        ApparelQty = PVrs2.Fields("clqty").Value
                    End If
                End If
                ' The first cell is the row's dated value, formatted by the same rule as the
                ' header dates.
                If ((AppGlobals.Comp_CompanyDateType = CompanyDateType_DOTNET)) Then
                    Throw_Total(q) = MastrMix2PrintFormat(CDate(PVrs2.Fields("dated").Value))
                Else
                    Throw_Total(q) = Format(PVrs2.Fields("dated").Value, "dd-MM-yyyy")
                End If
                q = q + 1
                Throw_Total(q) = PVrs2.Fields("refno").Value

                q = q + 1
                ' t1 is written only when ReportFilters(9) is "Y", mirroring the optional
                ' Tracking. No. column, so the cells after it shift by one exactly when the header
                ' did.
                If ReportFilters(9) = "Y" Then
                    Throw_Total(q) = PVrs2.Fields("t1").Value
                    q = q + 1
                End If
                ' vchno is trimmed and placed under W.O. No.; the numeric vchtype is shown through
                ' MasterData.Vchtype2ShortName.
                Throw_Total(q) = Trim(PVrs2.Fields("vchno").Value)
                q = q + 1
                Throw_Total(q) = MasterData.Vchtype2ShortName(PVrs2.Fields("vchtype").Value)
                q = q + 1
                ' The parameter cells use numberofparameter from the same config row the header
                ' used, so their count matches the parameter columns. Each para code is shown by
                ' name through MasterData.MasterParameterCode2Name.
                If PVrs.Fields("numberofparameter").Value = 1 Then
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para1").Value)
                    q = q + 1
                ElseIf PVrs.Fields("numberofparameter").Value = 2 Then
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para1").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para2").Value)
                    q = q + 1
                ElseIf PVrs.Fields("numberofparameter").Value = 3 Then
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para1").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para2").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para3").Value)
                    q = q + 1
                ElseIf PVrs.Fields("numberofparameter").Value = 4 Then
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para1").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para2").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para3").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para4").Value)
                    q = q + 1
                ElseIf PVrs.Fields("numberofparameter").Value = 5 Then
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para1").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para2").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para3").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para4").Value)
                    q = q + 1
                    Throw_Total(q) = MasterData.MasterParameterCode2Name(PVrs2.Fields("para5").Value)
                    q = q + 1
                End If
                ' In "All" mode the three groups are filled in header order: main from mqty1,
                ' alternate from aqty1 and sub from sqty1. A group is filled only when its qty1
                ' field is not null; otherwise five blank cells keep the later groups aligned.
                If ReportFilters(5) = "All" Then
                    If IsDBNull(PVrs2.Fields("mqty1").Value) = False Then
                        Throw_Total(q) = PVrs2.Fields("munit").Value
                        q = q + 1
                        ' The same quantity goes into either the Generated or the Consumed cell
                        ' depending on v6, and the other cell is blank. For example, a row with v6
                        ' 2 and mqty1 5 gives a blank under Generated and 5 under Consumed, and
                        ' only the Consumed footer grows by 5.
                        If PVrs2.Fields("v6").Value = 1 Then
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("mqty1").Value, 2)
                            ' A blank footer slot is first set to 0 so the addition below is
                            ' numeric. The slot then becomes the formatted running sum: a slot
                            ' holding 12.5 plus a row value of 3 becomes fnForFormat(15.5, 2).
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mqty1").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If PVrs2.Fields("v6").Value = 2 Then
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("mqty1").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mqty1").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        ' The rec quantity is shown and totalled with its sign flipped: a sum of 4
                        ' appears as -4 in the Adj. Qty cell and lowers that footer by 4. A null
                        ' sum leaves the cell blank and the footer unchanged.
                        If IsDBNull(PVrs2.Fields("recmqty1").Value) = True Then
                            Throw_Total(q) = ""
                            q = q + 1
                        Else
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("recmqty1").Value * (-1), 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recmqty1").Value) * (-1)), 2)
                            q = q + 1
                        End If
                        ' The Pending cell is filled whenever the group is present. Rows from the
                        ' two method 1 parts carry the fixed 0 here, so only method 2 rows add to
                        ' this footer.
                        Throw_Total(q) = fnForFormat(PVrs2.Fields("mclqty").Value, 2)
                        If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                        Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mclqty").Value), 2)
                        q = q + 1
                    Else
                        ' The five blanks stand in for the unit, Generated, Consumed, Adj. and
                        ' Pending cells of a group whose qty1 is null.
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                    End If
                    ' The alternate group is filled exactly like the main group, but from aqty1,
                    ' aunit, recaqty1 and aclqty, into the next five slots and their footers.
                    If IsDBNull(PVrs2.Fields("aqty1").Value) = False Then
                        Throw_Total(q) = PVrs2.Fields("aunit").Value
                        q = q + 1
                        If PVrs2.Fields("v6").Value = 1 Then
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("aqty1").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("aqty1").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If PVrs2.Fields("v6").Value = 2 Then
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("aqty1").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("aqty1").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If IsDBNull(PVrs2.Fields("recaqty1").Value) = True Then
                            Throw_Total(q) = ""
                            q = q + 1
                        Else
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("recaqty1").Value * (-1), 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat((Throw_Total_Footer(q)) + CDbl((PVrs2.Fields("recaqty1").Value) * (-1)), 2)
                            q = q + 1
                        End If
                        ' Like the main group's Pending cell, aclqty is formatted and added
                        ' without a null check.
                        Throw_Total(q) = fnForFormat(PVrs2.Fields("aclqty").Value, 2)
                        If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                        Throw_Total_Footer(q) = fnForFormat((Throw_Total_Footer(q)) + CDbl(PVrs2.Fields("aclqty").Value), 2)
                        q = q + 1
                    Else
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                    End If
                    ' The sub group is filled from sqty1, sunit, recsqty1 and sclqty. In "All"
                    ' mode it is the last group and ends at index 24 when tracking and five
                    ' parameters are on.
                    If IsDBNull(PVrs2.Fields("sqty1").Value) = False Then
                        Throw_Total(q) = PVrs2.Fields("sunit").Value
                        q = q + 1
                        If PVrs2.Fields("v6").Value = 1 Then
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("sqty1").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat((Throw_Total_Footer(q)) + CDbl(PVrs2.Fields("sqty1").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If PVrs2.Fields("v6").Value = 2 Then
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("sqty1").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat((Throw_Total_Footer(q)) + CDbl(PVrs2.Fields("sqty1").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If IsDBNull(PVrs2.Fields("recsqty1").Value) = True Then
                            Throw_Total(q) = ""
                            q = q + 1
                        Else
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("recsqty1").Value * (-1), 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recsqty1").Value) * (-1)), 2)
                            q = q + 1
                        End If
                        Throw_Total(q) = fnForFormat(PVrs2.Fields("sclqty").Value, 2)
                        If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                        Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("sclqty").Value), 2)
                        q = q + 1
                    Else
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                    End If
                ElseIf ReportFilters(5) = "Both" Then
                    ' In "Both" mode the row repeats the header pattern: AltUnit writes the main
                    ' then the alternate group. The same v6 split, sign flip and footer rules
                    ' apply as in "All" mode.
                    If InventorySettings.AltUnit = True Then
                        If IsDBNull(PVrs2.Fields("mqty1").Value) = False Then
                            Throw_Total(q) = PVrs2.Fields("munit").Value
                            q = q + 1
                            If PVrs2.Fields("v6").Value = 1 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("mqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If PVrs2.Fields("v6").Value = 2 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("mqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If IsDBNull(PVrs2.Fields("recmqty1").Value) = True Then
                                Throw_Total(q) = ""
                                q = q + 1
                            Else
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("recmqty1").Value * (-1), 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recmqty1").Value) * (-1)), 2)
                                q = q + 1
                            End If
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("mclqty").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mclqty").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If IsDBNull(PVrs2.Fields("aqty1").Value) = False Then
                            Throw_Total(q) = PVrs2.Fields("aunit").Value
                            q = q + 1
                            If PVrs2.Fields("v6").Value = 1 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("aqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("aqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If PVrs2.Fields("v6").Value = 2 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("aqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("aqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If IsDBNull(PVrs2.Fields("recaqty1").Value) = True Then
                                Throw_Total(q) = ""
                                q = q + 1
                            Else
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("recaqty1").Value * (-1), 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recaqty1").Value) * (-1)), 2)
                                q = q + 1
                            End If
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("aclqty").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("aclqty").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                    End If
                    ' SubUnit writes the main group again, matching the second main group the
                    ' header adds for this setting. It is read from the same mqty1, munit,
                    ' recmqty1 and mclqty fields.
                    If InventorySettings.SubUnit = True Then
                        ' With both settings on, each main-unit quantity is therefore added into
                        ' two different footer slots, one under each main group.
                        If IsDBNull(PVrs2.Fields("mqty1").Value) = False Then
                            Throw_Total(q) = PVrs2.Fields("munit").Value
                            q = q + 1
                            If PVrs2.Fields("v6").Value = 1 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("mqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If PVrs2.Fields("v6").Value = 2 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("mqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If IsDBNull(PVrs2.Fields("recmqty1").Value) = True Then
                                Throw_Total(q) = ""
                                q = q + 1
                            Else
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("recmqty1").Value * (-1), 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recmqty1").Value) * (-1)), 2)
                                q = q + 1
                            End If
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("mclqty").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("mclqty").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        If IsDBNull(PVrs2.Fields("sqty1").Value) = False Then
                            Throw_Total(q) = PVrs2.Fields("sunit").Value
                            q = q + 1
                            If PVrs2.Fields("v6").Value = 1 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("sqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("sqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If PVrs2.Fields("v6").Value = 2 Then
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("sqty1").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("sqty1").Value), 2)
                                q = q + 1
                            Else
                                Throw_Total(q) = ""
                                q = q + 1
                            End If
                            If IsDBNull(PVrs2.Fields("recsqty1").Value) = True Then
                                Throw_Total(q) = ""
                                q = q + 1
                            Else
                                Throw_Total(q) = fnForFormat(PVrs2.Fields("recsqty1").Value * (-1), 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recsqty1").Value) * (-1)), 2)
                                q = q + 1
                            End If
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("sclqty").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("sclqty").Value), 2)
                            q = q + 1
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                    End If
                Else
                    ' The single-unit modes read the generic fields. Unlike the other modes, a
                    ' zero ApparelQty1 leaves the Generated or Consumed cell blank and adds
                    ' nothing to the footer, so method 2 rows, whose qty1 is the literal 0, show
                    ' blanks there.
                    If IsDBNull(PVrs2.Fields("qty1").Value) = False Then
                        Throw_Total(q) = PVrs2.Fields("unit").Value
                        q = q + 1
                        If PVrs2.Fields("v6").Value = 1 Then
                            If ApparelQty1 = 0 Then
                                Throw_Total(q) = ""
                                q = q + 1
                            Else
                                ' ApparelQty1 already holds qty1 with null read as 0, so the cell
                                ' and the footer use it directly instead of reading the field
                                ' again.
                                Throw_Total(q) = fnForFormat(ApparelQty1, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + (ApparelQty1), 2)
                                q = q + 1
                            End If
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        ' Rows with v6 2 fill the Consumed cell instead, under the same
                        ' zero-means-blank rule.
                        If PVrs2.Fields("v6").Value = 2 Then
                            If ApparelQty1 = 0 Then
                                Throw_Total(q) = ""
                                q = q + 1
                            Else
                                Throw_Total(q) = fnForFormat(ApparelQty1, 2)
                                If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                                Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + (ApparelQty1), 2)
                                q = q + 1
                            End If
                        Else
                            Throw_Total(q) = ""
                            q = q + 1
                        End If
                        ' recqty1 is negated for the Adj. Qty cell and footer, the same as the
                        ' per-unit rec fields in the other modes.
                        If IsDBNull(PVrs2.Fields("recqty1").Value) = True Then
                            Throw_Total(q) = ""
                            q = q + 1
                        Else
                            Throw_Total(q) = fnForFormat(PVrs2.Fields("recqty1").Value * (-1), 2)
                            If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                            Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl((PVrs2.Fields("recqty1").Value) * (-1)), 2)
                            q = q + 1
                        End If
                        ' clqty is formatted and added to the Pending footer without a null check.
                        ' Rows from the method 1 parts carry 0 here.
                        Throw_Total(q) = fnForFormat(PVrs2.Fields("clqty").Value, 2)
                        If (Len(Trim(Throw_Total_Footer(q))) = 0) Then Throw_Total_Footer(q) = 0
                        Throw_Total_Footer(q) = fnForFormat(Throw_Total_Footer(q) + CDbl(PVrs2.Fields("clqty").Value), 2)
                        q = q + 1
                    Else
                        ' Five blanks when qty1 is null keep the cell count in step with the five
                        ' unit columns.
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                        Throw_Total(q) = ""
                        q = q + 1
                    End If
                End If

                Dim Lvi As ListViewItem
                ' The item is built from the whole 41-slot array: slot 0 becomes the item text and
                ' the rest become subitems. In Details view only subitems with a matching column
                ' are shown.
                Lvi = New ListViewItem(Throw_Total)
                ' The Tag holds vchcode, series and vchtype joined by semicolons with a trailing
                ' semicolon, for example "120;3;5;", so the row can be traced back to its voucher.
                Lvi.Tag = PVrs2.Fields("vchcode").Value & ";" & PVrs2.Fields("series").Value & ";" & PVrs2.Fields("vchtype").Value & ";"
                ' Items are added as they are read, so the list keeps the query's ORDER BY.
                MastList.Items.Add(Lvi)
                ' Advances the detail recordset. After its last row the inner loop ends and the
                ' outer loop moves to the next parameterconfig row.
                PVrs2.MoveNext()
            End While
            ' Columns are cleared only before the outer loop, so each further config row appends
            ' its own set of columns and rows after the previous ones.
            PVrs.MoveNext()
        End While

' Shared finish for the normal path, the early exit and an abort.
EndReport:
        ' Details view with grid lines and full-row selection is applied on every path through the
        ' method.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both AppGlobals flags are set to True and the progress bar is hidden. DoEvents lets the
        ' form repaint before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for bracket quoting. The name is trimmed first and
    ''' any closing bracket inside it is doubled, so the name cannot end the quoted identifier
    ''' early.
    ''' </summary>
    Private Function SqlColumnName(ByVal name As Object) As String
        ' Worked example: " Print Name " becomes [Print Name], and a]b becomes [a]]b].
        Return "[" & Replace(Trim(CStr(name)), "]", "]]") & "]"
    End Function
End Class
