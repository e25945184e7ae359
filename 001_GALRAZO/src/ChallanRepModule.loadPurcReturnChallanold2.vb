' Builds the purchase-return challan statement in a ListView, listing each challan line with its
' challan, adjusted and pending quantities, an optional unit price and amount, and optionally the
' first adjusting voucher. ReportFilters(10) chooses between two layouts: one with up to five
' item-parameter columns, driven by the parameterconfig table and
' InventorySettings.udtInvParameterDet.NumberofParameter, and a plain one. Both compose SQL
' against vchitemref, master1 and tran1, run it through QueryExecutor, and walk the records,
' blanking party, reference, item and material-centre cells that repeat from the previous record.
' Column totals build up in Throw_Total_Footer by column index, and every exit sets the shared
' abort and entry flags and hides the progress bar.
Partial Public Class ChallanRepModule


    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the party mode ("ALL", "GROUP", "ONE",
    ''' "SELECTED" or "CATEGORY"), 1 the group list for GROUP and its header text, 2 a party or
    ''' category name, 3 a series name or "--All Series--", 4 and 5 the from and to dates, and 6 a
    ''' master1 column name pasted into the item-name subquery. Index 7 is the material-centre flag,
    ''' 8 the price flag, 9 the adjustment-detail flag and 10 the parameter-layout flag; each flag
    ''' counts as on only for the exact text "Y". SelectedMaster is not read, and ReportReload comes
    ''' back True after a build.
    ''' </summary>
    Public Sub loadPurcReturnChallanold2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const ReportingDateType As String = CompanyDateTypeAD
        Dim loopcnt As Long
        ' With the refresh box ticked and ReportReload already True, the build is skipped
        ' entirely. GoTo jumps to SkipReport, which sets the same flags again and leaves the list
        ' as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
            GoTo SkipReport
        End If
        ' Set before anything is built, so the next call with the refresh box ticked takes the
        ' skip branch above.
        ReportReload = True
        LableHading.Text = "Purchase Return Challan Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Gets every header and footer label plus the footer total array before any column or row
        ' is added. The plain layout repeats this call after composing its query.
        Call Assign_Additional_Feature_Labeltexts(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Starts at -1 so the first record compares as a new reference. Because it is declared
        ' outside the parameter loop, it keeps the last refcode between passes. The trackers
        ' declared with initializers inside that loop are reset to -1 at the start of every pass,
        ' since VB re-runs a Dim initializer each time the block is entered.
        Dim rstRefCode As Long = -1
        If ReportFilters(10) = "Y" Then
            ' The parameterconfig rows with itemgrpcode=-1 drive the loop below, and p1..p5 of
            ' each row become the parameter column captions. How many parameter columns appear is
            ' decided by InventorySettings, not by the numberofparameter field read here.
            Dim cstrsql As String = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
            Dim crecord As New ADODB.Recordset
            crecord = QueryExecutor.RunSqlQueryReturn(cstrsql, 1)
            ' Everything up to crecord.MoveNext (the columns, the query and the row loop) runs
            ' once for each configuration row returned. If no row comes back, no column is added
            ' and the list stays empty.
            Do While crecord.EOF = False
                'GenerateColumn
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
                End If
                ' A NumberofParameter of 1 to 5 adds that many columns, captioned P1(...) to
                ' P5(...) from the matching p field of the current configuration row; any other
                ' value adds none. The row fill tests the same setting, so parameter cells and
                ' captions stay in step.
                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                    MastList.Columns.Add("P1(" & crecord.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                    MastList.Columns.Add("P1(" & crecord.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & crecord.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                    MastList.Columns.Add("P1(" & crecord.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & crecord.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & crecord.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                    MastList.Columns.Add("P1(" & crecord.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & crecord.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & crecord.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & crecord.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                    MastList.Columns.Add("P1(" & crecord.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & crecord.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & crecord.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & crecord.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & crecord.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' After the parameters, Challan Qty. receives opqty, Adj. Qty. receives qty1 and
                ' Pending Qty. receives clqty, followed by Unit. The row fill writes the cells in
                ' exactly this order.
                MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' The adjustment block comes last, so its cells are appended after everything else
                ' in the row. Adj. Amt. also needs the price flag.
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(8) = "Y" Then
                        MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                    End If
                End If
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True

                Dim i As Integer
                ' Sized only after the columns exist. VB bounds are inclusive, so there is one
                ' spare slot. Because this Dim sits inside the configuration loop, the array is
                ' allocated again on every pass with that pass's column count.
                Dim Items(MastList.Columns.Count) As String
                Dim lst As ListViewItem
                ' These trackers hold the previous record's codes. Rows come sorted by date and
                ' voucher, so comparing each record with the one before decides which descriptive
                ' cells are repeated and which are blanked.
                Dim PartyCode As Long = -1
                Dim rstItemCode As Long = -1
                Dim rstMcCode As Long = -1
                Dim str As String
                ' With the adjustment flag the query also returns adjdate, adjvchno, adjvchcode,
                ' adjseries and adjvchtype. Without it those columns do not exist, and the loop
                ' reads them only when ReportFilters(9) is "Y".
                If ReportFilters(9) = "Y" Then
                    str = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,"
                    str = str & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
                    str = str & "(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                    str = str & "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                    ' opqty sums Mainqty of method=1 rows, excluding vchtype 0, for the same item,
                    ' the same refcode and all five parameter values within the date range. qty1
                    ' does the same for method=2 rows. In this layout every figure is therefore
                    ' per parameter combination.
                    str = str & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as opqty,"
                    str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as qty1,"
                    ' clqty has no method or vchtype condition, so it totals every row of the
                    ' item, refcode and parameter set within the range. With method=1 rows
                    ' totalling 10, method=2 rows totalling -4 and nothing else, opqty is 10, qty1
                    ' is -4 and clqty is 6, shown as 10, 4 and 6.
                    str = str & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clqty,"
                    ' The adj* subqueries use top 1 without an order by and without the date
                    ' range. When several method=2 rows match, each one reports whichever matching
                    ' row the server returns first.
                    str = str & " (select top 1 dated from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjdate,"
                    str = str & " (select top 1 vchno from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchno,"
                    str = str & " (select top 1 vchcode from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchcode,"
                    str = str & " (select top 1 seriescode from tran1 as t where t.vchcode in(select vchcode from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=2)) as adjseries,"
                    str = str & " (select top 1 vchtype from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchtype,"
                    ' unit is the name of the master1 row whose code equals the item's v1 value.
                    str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    str = str & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode  "
                    str = str & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
                    str = str & ",(select sum(amount) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
                    str = str & " and ip.refcode=vchitemref.refcode  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as amt "
                    ' clamt sums the amount of method=1 rows for the item, refcode and parameters,
                    ' with no vchtype condition. Divided by opqty, it gives the unit price used
                    ' for Price, Amount and Adj. Amt.: clamt 1000 with opqty 20 gives 50.
                    str = str & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clamt  "
                    ' The outer rows are rectype 10, method=1 lines dated inside the inclusive
                    ' range. The party and series conditions below are appended to this same where
                    ' clause, before the group by closes the inner select.
                    str = str & " from vchitemref where rectype in( " & 10 & ") and method=1 "
                    str = str & " and dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & ""

                Else
                    ' This variant without adjustment detail is identical except that it leaves
                    ' out the adj* columns, so the two branches differ in column count.
                    str = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,"
                    str = str & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
                    str = str & "(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                    str = str & "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                    str = str & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " )as opqty,"
                    str = str & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as qty1,"
                    str = str & " (select sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clqty,"
                    str = str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    str = str & ",(select sum(amount) from vchitemref as ip where ip.vchtype=0 and  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode  "
                    str = str & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
                    str = str & ",(select sum(amount) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
                    str = str & " and ip.refcode=vchitemref.refcode  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as amt "
                    str = str & ",(select sum(amount)  from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                    str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clamt  "
                    str = str & "  from vchitemref where rectype in( " & 10 & ") and method=1 "
                    str = str & " and dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & ""
                End If

                ' ALL adds no condition. CATEGORY, which gets a header text below, adds no
                ' condition either.
                If ReportFilters(0) = "ALL" Then

                    str = str & ""

                ElseIf ReportFilters(0) = "GROUP" Then
                    ' Filter4stringmaker's output is followed directly by -1 inside the
                    ' parentheses, so it must be empty or end in a comma for the list to parse:
                    ' output "12,15," yields parentgrp in (12,15,-1).
                    str = str & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & Filter4stringmaker(ReportFilters(1), False) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    ' Matches the one party by name or alias, with single quotes doubled so an
                    ' apostrophe in the name stays inside the literal.
                    str = str & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' AppGlobals.TempSelectedAccount is pasted in as the list itself, so it has to
                    ' hold a comma-separated list of party codes.
                    str = str & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
                End If
                ' Only the exact text "--All Series--" skips the series filter; any other value is
                ' resolved through MasterSeriesName2Code.
                If ReportFilters(3) = "--All Series--" Then
                    str = str & ""
                Else
                    str = str & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
                End If
                ' group by lists every plain column of the inner select, including para1..para5,
                ' so lines that differ only in parameters stay as separate rows. Ordering by date,
                ' voucher code, type, number and refcode keeps the lines of one voucher next to
                ' each other, and the previous-record blanking depends on that.
                str = str & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v order by dated,vchcode,vchtype,vchno,refcode"


                ' CATEGORY shows ReportFilters(2) like ONE does. A mode outside these five leaves
                ' Lbl_Header2 as it was.
                If ReportFilters(0) = "ONE" Then
                    Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "ALL" Then
                    Lbl_Header2.Text = "Account Name   : All"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header2.Text = "Account Name   : Selected"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
                End If

                Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

                ' When the company date type equals ReportingDateType (CompanyDateTypeAD), the
                ' range goes through FindReportingDate; otherwise it is shown as dd-MM-yyyy. Row
                ' dates follow the same rule, but the adjustment date does not.
                If AppGlobals.Comp_CompanyDateType = ReportingDateType Then
                    Lbl_Header5.Text = "From : " & FindReportingDate(CDate(ReportFilters(4))) & " To : " & FindReportingDate(CDate(ReportFilters(5)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
                End If

                Dim TRecord As New ADODB.Recordset
                ' The loop below uses TRecord.RecordCount for the progress bar, so the recordset
                ' returned here has to report its count.
                TRecord = QueryExecutor.RunSqlQueryReturn(str, 1)

                loopcnt = 1
                Do While TRecord.EOF = False
                    ' An abort in this layout jumps straight to SkipReport, leaving the record
                    ' loop and the configuration loop at once. The flag has to be False on entry
                    ' for any row to load, and this method only ever sets it to True.
                    If AppGlobals.reportAbort = True Then
                        GoTo SkipReport
                    End If
                    ' Progress uses the record number before it is incremented: with 200 records,
                    ' the 50th sets the bar to 25.
                    PrgressBar.Value = CInt((loopcnt / TRecord.RecordCount) * 100)
                    loopcnt = loopcnt + 1
                    ' Items is reused for every record, so each cell is cleared first. That is why
                    ' the blank-filling branches below only need to move i forward.
                    For i = 0 To (MastList.Columns.Count - 1)
                        Items(i) = ""
                    Next
                    ' A new party, always the case on the first record because PartyCode starts at
                    ' -1, shows the date, reference number and party name in full. A repeated
                    ' party shows them only when the refcode changes, in the Else branch.
                    If PartyCode <> TRecord.Fields("partycode").Value Then
                        If AppGlobals.Comp_CompanyDateType = ReportingDateType Then
                            Items(0) = FindReportingDate(CDate(TRecord.Fields("dated").Value))
                        Else
                            Items(0) = Format(TRecord.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        Items(1) = Trim(TRecord.Fields("refno").Value)
                        i = 2
                        Items(i) = TRecord.Fields("pname").Value : i = i + 1
                        ' Item details appear when the item or the refcode differs from the
                        ' previous record; otherwise the whole item block is blank. With the
                        ' material-centre flag, the block then splits on whether mcname is null
                        ' and, if it is not, on whether the centre changed.
                        If rstItemCode <> TRecord.Fields("itemcode").Value Or rstRefCode <> TRecord.Fields("refcode").Value Then
                            Items(i) = TRecord.Fields("Iname").Value : i = i + 1

                            If ReportFilters(7) = "Y" Then
                                ' A null material-centre name still takes its cell, and the
                                ' parameter names, quantities, unit, price and amount follow as in
                                ' the other cases.
                                If IsDBNull(TRecord.Fields("mcname").Value) Then
                                    Items(i) = "" : i = i + 1
                                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                        ' MasterParameterCode2Name turns each stored parameter
                                        ' code into its display name. The number of cells written
                                        ' matches the parameter columns added for the same
                                        ' NumberofParameter.
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                    End If
                                    ' Challan Qty. shows opqty formatted by FormatNumberDown with
                                    ' InventorySettings.QtyDecimal. The footer cell at the same
                                    ' index is set to 0 when empty, and opqty is added to it and
                                    ' rounded to 2 places.
                                    Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                    ' qty1 is null when no method=2 row matches, and its cell is
                                    ' then blank. A positive value is shown as it is; zero or a
                                    ' negative value is negated, so -4 shows 4 and adds 4 to the
                                    ' footer.
                                    If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                        If TRecord.Fields("qty1").Value > 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = "" : i = i + 1
                                    End If
                                    ' Pending Qty. is shown without its sign: a clqty of -6 shows
                                    ' 6. Unit follows in both branches, and with the price flag
                                    ' the Price cell comes right after it as clamt/opqty rounded
                                    ' to 2 places.
                                    If TRecord.Fields("clqty").Value >= 0 Then
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    End If
                                    ' Amount multiplies that price by the unsigned pending
                                    ' quantity. With clamt 1000, opqty 20 and clqty 6 the cell
                                    ' shows 50 × 6 = 300, and 300 is added to the Amount footer.
                                    If ReportFilters(8) = "Y" Then
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                        Else
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        End If
                                    End If
                                Else
                                    ' For a named material centre, the centre name is written only
                                    ' when it differs from the previous record. The parameters and
                                    ' figures are written in both cases.
                                    If rstMcCode <> TRecord.Fields("mccode").Value Then
                                        Items(i) = TRecord.Fields("mcname").Value : i = i + 1
                                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                        End If
                                        Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                        If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                            If TRecord.Fields("qty1").Value > 0 Then
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                            Else
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = "" : i = i + 1
                                        End If
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        End If
                                        If ReportFilters(8) = "Y" Then
                                            If TRecord.Fields("clqty").Value >= 0 Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                            Else
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            End If
                                        End If
                                    Else
                                        ' Same material centre as the previous record: its cell is
                                        ' blank, and the parameters, quantities, unit, price and
                                        ' amount are still written.
                                        Items(i) = "" : i = i + 1
                                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                        End If
                                        Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                        If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                            If TRecord.Fields("qty1").Value > 0 Then
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                            Else
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = "" : i = i + 1
                                        End If
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        End If
                                        If ReportFilters(8) = "Y" Then
                                            If TRecord.Fields("clqty").Value >= 0 Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                            Else
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            End If
                                        End If

                                    End If
                                End If

                            Else
                                ' Without the material-centre flag no centre cell exists, so the
                                ' parameter names follow the item name directly, then the same
                                ' quantity, unit, price and amount cells.
                                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                End If
                                ' Challan, Adj. and Pending are written here just as in the centre
                                ' branches. Each footer cell starts from 0 and grows by the
                                ' unsigned value shown.
                                Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                    If TRecord.Fields("qty1").Value > 0 Then
                                        Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                    Else
                                        Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                    End If
                                Else
                                    Items(i) = "" : i = i + 1
                                End If
                                If TRecord.Fields("clqty").Value >= 0 Then
                                    Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                    Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                    If ReportFilters(8) = "Y" Then
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                    End If
                                Else
                                    Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                    Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                    If ReportFilters(8) = "Y" Then
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                    End If
                                End If
                                If ReportFilters(8) = "Y" Then
                                    If TRecord.Fields("clqty").Value >= 0 Then
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                    Else
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                    End If
                                End If

                            End If

                        Else
                            ' Item and refcode are both unchanged. Blank cells are counted out for
                            ' the item, the optional centre, the four quantity and unit cells and
                            ' the optional Price and Amount, which moves i so any adjustment cells
                            ' are appended after them.
                            Items(i) = "" : i = i + 1
                            If ReportFilters(7) = "Y" Then Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            If ReportFilters(8) = "Y" Then
                                Items(i) = "" : i = i + 1
                                Items(i) = "" : i = i + 1
                            End If


                        End If
                    Else
                        ' Same party as the previous record: date, reference number and party name
                        ' appear only when the refcode changes, and are blank otherwise, so the
                        ' lines of one reference read as a group under a single heading.
                        If rstRefCode <> TRecord.Fields("refcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = ReportingDateType Then
                                Items(0) = FindReportingDate(CDate(TRecord.Fields("dated").Value))
                            Else
                                Items(0) = Format(TRecord.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            Items(1) = Trim(TRecord.Fields("refno").Value)
                            i = 2
                            Items(i) = TRecord.Fields("pname").Value : i = i + 1
                        Else
                            Items(0) = ""
                            Items(1) = ""
                            i = 2
                            Items(i) = "" : i = i + 1
                        End If
                        ' The comparison still includes the refcode, so a new reference always
                        ' shows its item even when the item code equals the previous record's.
                        If rstItemCode <> TRecord.Fields("itemcode").Value Or rstRefCode <> TRecord.Fields("refcode").Value Then
                            Items(i) = TRecord.Fields("Iname").Value : i = i + 1

                            If ReportFilters(7) = "Y" Then
                                If IsDBNull(TRecord.Fields("mcname").Value) Then
                                    Items(i) = "" : i = i + 1
                                    If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                    ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                        Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                    End If
                                    ' As in the new-party case, opqty goes to Challan Qty. and its
                                    ' footer. For opqty 12 the cell shows 12 and the footer grows
                                    ' by 12.
                                    Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                    If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                        If TRecord.Fields("qty1").Value > 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = "" : i = i + 1
                                    End If
                                    ' A clqty of 0 takes the non-negative branch and shows 0. Unit
                                    ' and, with the price flag, the clamt/opqty price follow.
                                    If TRecord.Fields("clqty").Value >= 0 Then
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    End If
                                    ' Amount uses the unsigned pending quantity. For clamt 600,
                                    ' opqty 12 and clqty -3 the price is 50 and the amount 150.
                                    If ReportFilters(8) = "Y" Then
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                        Else
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        End If
                                    End If
                                Else
                                    ' Under the same party, a centre that differs from the
                                    ' previous record gets its name written, followed by the
                                    ' parameters and figures.
                                    If rstMcCode <> TRecord.Fields("mccode").Value Then
                                        Items(i) = TRecord.Fields("mcname").Value : i = i + 1
                                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                        End If
                                        Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                        If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                            If TRecord.Fields("qty1").Value > 0 Then
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                            Else
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = "" : i = i + 1
                                        End If
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        End If
                                        If ReportFilters(8) = "Y" Then
                                            If TRecord.Fields("clqty").Value >= 0 Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                            Else
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            End If
                                        End If
                                    Else
                                        ' The centre matches the previous record, so its cell is
                                        ' blank while the rest of the line is still filled.
                                        Items(i) = "" : i = i + 1
                                        If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                        ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                            Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                        End If
                                        Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                        If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                            If TRecord.Fields("qty1").Value > 0 Then
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                            Else
                                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = "" : i = i + 1
                                        End If
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                            If ReportFilters(8) = "Y" Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                            End If
                                        End If
                                        If ReportFilters(8) = "Y" Then
                                            If TRecord.Fields("clqty").Value >= 0 Then
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value)), 2) : i = i + 1
                                            Else
                                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Same party, no centre flag: parameter names follow the item
                                ' cell, then the figures.
                                If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para1").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para2").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para3").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para4").Value) : i = i + 1
                                    Items(i) = MasterData.MasterParameterCode2Name(TRecord.Fields("para5").Value) : i = i + 1
                                End If
                                Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                    If TRecord.Fields("qty1").Value > 0 Then
                                        Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                    Else
                                        Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                    End If
                                Else
                                    Items(i) = "" : i = i + 1
                                End If
                                If TRecord.Fields("clqty").Value >= 0 Then
                                    Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                    Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                    If ReportFilters(8) = "Y" Then
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                    End If
                                Else
                                    Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                    Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                    If ReportFilters(8) = "Y" Then
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                    End If
                                End If
                                If ReportFilters(8) = "Y" Then
                                    If TRecord.Fields("clqty").Value >= 0 Then
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value), 2) : i = i + 1
                                    Else
                                        Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                    End If
                                End If
                            End If

                        Else
                            ' Item and refcode unchanged under the same party: the same blank
                            ' count as in the new-party case moves i forward.
                            Items(i) = "" : i = i + 1
                            If ReportFilters(7) = "Y" Then Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                            If ReportFilters(8) = "Y" Then
                                Items(i) = "" : i = i + 1
                                Items(i) = "" : i = i + 1
                            End If

                        End If
                    End If
                    ' Trackers are updated only after the cells are filled, so the comparisons
                    ' above always see the previous record. CLng converts each field; mccode is
                    ' read even when the centre flag is off.
                    PartyCode = CLng(TRecord.Fields("partycode").Value)
                    rstItemCode = CLng(TRecord.Fields("itemcode").Value)
                    rstMcCode = CLng(TRecord.Fields("mccode").Value)
                    rstRefCode = CLng(TRecord.Fields("refcode").Value)
                    ' Adjustment cells are added only when the line has method=2 rows (qty1 not
                    ' null) and the flag is on; otherwise the row ends where the main block
                    ' stopped. The date is always dd-MM-yyyy, regardless of the company date type.
                    If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                        If ReportFilters(9) = "Y" Then
                            Items(i) = Format(TRecord.Fields("adjdate").Value, "dd-MM-yyyy") : i = i + 1
                            ' Adj. By joins the trimmed adjusting voucher number and the short
                            ' name of its voucher type with a slash.
                            Items(i) = Trim(TRecord.Fields("adjvchno").Value) & "/" & MasterData.Vchtype2ShortName(TRecord.Fields("adjvchtype").Value) : i = i + 1
                            ' A positive qty1 is shown as it is; zero or a negative value is
                            ' negated, so -5 shows 5. Either way the unsigned value goes into the
                            ' footer.
                            If TRecord.Fields("qty1").Value > 0 Then
                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                            Else
                                Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                            End If
                            ' Adj. Amt. is the clamt/opqty unit price times qty1 as stored,
                            ' rounded to 2 places and added to its footer: price 50 with qty1 2
                            ' gives 100.
                            If ReportFilters(8) = "Y" Then
                                Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("qty1").Value), 2) : i = i + 1
                            End If
                        End If
                    End If


                    lst = New ListViewItem(Items)
                    ' The shape of the Tag depends on the record. A line with no method=2 rows
                    ' carries only "vchcode;series;vchtype;".
                    If IsDBNull(TRecord.Fields("qty1").Value) Then
                        lst.Tag = TRecord.Fields("Vchcode").Value & ";" & TRecord.Fields("series").Value & ";" & TRecord.Fields("vchtype").Value & ";"
                    Else
                        If ReportFilters(9) = "Y" Then
                            ' With adjustment detail, the Tag starts with "Challanvchopn" and
                            ' carries both the challan voucher and the first adjusting voucher,
                            ' each as code, series and type.
                            lst.Tag = "Challanvchopn;" & TRecord.Fields("vchcode").Value & ";" & TRecord.Fields("series").Value & ";" & TRecord.Fields("vchtype").Value & ";" & TRecord.Fields("adjvchcode").Value & ";" & TRecord.Fields("adjseries").Value & ";" & TRecord.Fields("adjvchtype").Value & ";"
                        ElseIf ReportFilters(7) = "Y" Then
                            ' Otherwise the Tag starts with "PurcReturnChallanParadet", followed
                            ' by party name, centre flag and name, series, dates, item column,
                            ' item name, price flag and the five parameter codes. Without the
                            ' centre flag, the flag is "N" and the name is empty.
                            lst.Tag = "PurcReturnChallanParadet;" & TRecord.Fields("pname").Value & ";Y;" & TRecord.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & TRecord.Fields("iname").Value & ";" & ReportFilters(8) & ";" & TRecord.Fields("para1").Value & ";" & TRecord.Fields("para2").Value & ";" & TRecord.Fields("para3").Value & ";" & TRecord.Fields("para4").Value & ";" & TRecord.Fields("para5").Value & ";"
                        Else
                            lst.Tag = "PurcReturnChallanParadet;" & TRecord.Fields("pname").Value & ";N;" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & TRecord.Fields("iname").Value & ";" & ReportFilters(8) & ";" & TRecord.Fields("para1").Value & ";" & TRecord.Fields("para2").Value & ";" & TRecord.Fields("para3").Value & ";" & TRecord.Fields("para4").Value & ";" & TRecord.Fields("para5").Value & ";"
                        End If
                    End If
                    MastList.Items.Add(lst)
                    TRecord.MoveNext()
                Loop

                ' Moves to the next configuration row, and the whole build above runs again for
                ' it.
                crecord.MoveNext()
            Loop
        Else
            'GenerateColumn
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                End If
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim i As Integer
            ' Sized after the columns are added, with one spare slot because VB bounds are
            ' inclusive.
            Dim Items(MastList.Columns.Count) As String
            Dim lst As ListViewItem
            ' These trackers start at -1, so the first record shows its party, reference and item.
            ' They are declared once, so their values carry from record to record.
            Dim PartyCode As Long = -1
            Dim rstItemCode As Long = -1
            Dim rstMcCode As Long = -1
            Dim str As String
            ' Without parameters, the quantity and amount subqueries match only item and refcode.
            ' Each is written as top 1 sum(...) with no group by, which still yields the single
            ' aggregate value.
            If ReportFilters(9) = "Y" Then
                str = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,"
                str = str & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
                str = str & "(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                str = str & "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                str = str & " (select top 1 sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as opqty,"
                str = str & " (select top 1 sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as qty1,"
                ' clqty again has no method or vchtype condition: method=1 lines of 8 and method=2
                ' lines of -3 give opqty 8, qty1 -3 and clqty 5.
                str = str & " (select top 1 sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clqty,"
                str = str & " (select top 1 dated from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjdate,"
                str = str & " (select top 1 vchno from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchno,"
                str = str & " (select top 1 vchcode from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchcode,"
                str = str & " (select top 1 seriescode from tran1 as t where t.vchcode in(select vchcode from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=2)) as adjseries,"
                str = str & " (select top 1 vchtype from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2) as adjvchtype,"
                str = str & "(select top 1 name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                str = str & ",(select top 1 sum(amount) from vchitemref as ip where ip.vchtype=0 and  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode   "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
                str = str & ",(select top 1 sum(amount) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
                str = str & " and ip.refcode=vchitemref.refcode  "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as amt "
                ' clamt sums the amount of method=1 rows for the item and refcode, and it is
                ' divided by opqty for every price shown in this layout.
                str = str & ",(select top 1 sum(amount)  from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clamt  "
                str = str & "  from vchitemref where rectype in( " & 10 & ") and method=1 "
                str = str & "  and dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & ""

            Else
                str = "select * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,partycode,vchno,vchcode,vchtype,"
                str = str & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select t10 from master1 where code=vchitemref.partycode and mastertype=2) as GstNo,(select t18 from master1 where code=vchitemref.partycode and mastertype=2) as MobileNo,"
                str = str & "(select " & ReportFilters(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                str = str & "(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                str = str & " (select top 1 sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=1 "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " )as opqty,"
                str = str & " (select top 1 sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as qty1,"
                str = str & " (select top 1 sum(Mainqty) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode  and ip.refcode=vchitemref.refcode "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clqty,"
                str = str & "(select top 1 name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                str = str & ",(select top 1 sum(amount) from vchitemref as ip where ip.vchtype=0 and  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode   "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as opamt "
                str = str & ",(select top 1 sum(amount) from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0  "
                str = str & " and ip.refcode=vchitemref.refcode  "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as amt "
                str = str & ",(select top 1 sum(amount)  from vchitemref as ip where  ip.rectype in( " & 10 & ") and ip.itemcode=vchitemref.itemcode and ip.method=1  and ip.refcode=vchitemref.refcode "
                str = str & " and ip.dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & " ) as clamt  "
                str = str & "  from vchitemref where rectype in( " & 10 & ") and method=1 "
                str = str & " and dated>=" & DateSaver(CDate(ReportFilters(4)), 0, False) & " and dated<=" & DateSaver(CDate(ReportFilters(5)), 0, False) & ""
            End If

            ' The party conditions are the same as in the parameter layout: nothing for ALL or
            ' CATEGORY, parent groups for GROUP, name or alias for ONE, and the pasted code list
            ' for SELECTED.
            If ReportFilters(0) = "ALL" Then

                str = str & ""

            ElseIf ReportFilters(0) = "GROUP" Then
                str = str & " and partycode in (select code from master1 where mastertype=2 and parentgrp in (" & Filter4stringmaker(ReportFilters(1), False) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                str = str & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') )"
            ElseIf ReportFilters(0) = "SELECTED" Then
                str = str & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"
            End If
            If ReportFilters(3) = "--All Series--" Then
                str = str & ""
            Else
                str = str & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 11) & ")  "
            End If
            ' Grouping leaves out the parameter columns, so all parameter variants of a line merge
            ' into one row. Ordering by date, item name and refcode keeps rows of one item
            ' together within a day.
            str = str & " group by itemcode,refcode,refno,vchcode,vchtype,vchno,duedate,dated,bincode,mccode,partycode) as v order by dated,Iname,refcode"

            ' Repeated once the query text is ready and before the header texts are written, with
            ' the same labels and footer array.
            Call Assign_Additional_Feature_Labeltexts(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If

            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)

            If AppGlobals.Comp_CompanyDateType = ReportingDateType Then
                Lbl_Header5.Text = "From : " & FindReportingDate(CDate(ReportFilters(4))) & " To : " & FindReportingDate(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            Dim TRecord As New ADODB.Recordset
            TRecord = QueryExecutor.RunSqlQueryReturn(str, 1)

            loopcnt = 1
            Do While TRecord.EOF = False
                ' Here an abort uses Exit Do and then falls through to SkipReport.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Same progress rule: record number over RecordCount, times 100, rounded by CInt.
                PrgressBar.Value = CInt((loopcnt / TRecord.RecordCount) * 100)

                loopcnt = loopcnt + 1
                For i = 0 To (MastList.Columns.Count - 1)
                    Items(i) = ""
                Next

                ' PartyCode starts at -1, so the first record always shows date, reference number
                ' and party. After that, only a party change leads here.
                If PartyCode <> TRecord.Fields("partycode").Value Then
                    If AppGlobals.Comp_CompanyDateType = ReportingDateType Then
                        Items(0) = FindReportingDate(CDate(TRecord.Fields("dated").Value))
                    Else
                        Items(0) = Format(TRecord.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Items(1) = Trim(TRecord.Fields("refno").Value)
                    i = 2
                    Items(i) = TRecord.Fields("pname").Value : i = i + 1
                    If rstItemCode <> TRecord.Fields("itemcode").Value Or rstRefCode <> TRecord.Fields("refcode").Value Then
                        Items(i) = TRecord.Fields("Iname").Value : i = i + 1

                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(TRecord.Fields("mcname").Value) Then
                                Items(i) = "" : i = i + 1
                            Else
                                ' When the centre, item or refcode differs from the previous
                                ' record, the centre name is written with all the figures.
                                ' Otherwise five blank cells, plus two for the price pair, move i
                                ' forward.
                                If rstMcCode <> TRecord.Fields("mccode").Value Or rstItemCode <> TRecord.Fields("itemcode").Value Or rstRefCode <> TRecord.Fields("refcode").Value Then
                                    Items(i) = TRecord.Fields("mcname").Value : i = i + 1
                                    Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                    If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                        If TRecord.Fields("qty1").Value > 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = "" : i = i + 1
                                    End If
                                    ' Pending Qty. is shown without its sign and Unit follows.
                                    ' With the price flag, Price is clamt/opqty: clamt 400 with
                                    ' opqty 8 gives 50.
                                    If TRecord.Fields("clqty").Value >= 0 Then
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    End If
                                    ' Amount is that price times the unsigned pending quantity,
                                    ' added to the Amount footer: 50 × 5 gives 250.
                                    If ReportFilters(8) = "Y" Then
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value), 2) : i = i + 1
                                        Else
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        End If
                                    End If
                                Else
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    If ReportFilters(8) = "Y" Then
                                        Items(i) = "" : i = i + 1
                                        Items(i) = "" : i = i + 1
                                    End If
                                End If
                            End If
                        Else
                            ' Without the centre flag, the figures follow the item name directly:
                            ' opqty 8, qty1 null and clqty 8 show 8, a blank and 8.
                            Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                            If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                If TRecord.Fields("qty1").Value > 0 Then
                                    Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                Else
                                    Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                End If
                            Else
                                Items(i) = "" : i = i + 1
                            End If
                            If TRecord.Fields("clqty").Value >= 0 Then
                                Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                If ReportFilters(8) = "Y" Then
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                End If
                            Else
                                Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                If ReportFilters(8) = "Y" Then
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                End If
                            End If
                            If ReportFilters(8) = "Y" Then
                                If TRecord.Fields("clqty").Value >= 0 Then
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value), 2) : i = i + 1
                                Else
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                End If
                            End If
                        End If

                    Else
                        ' Item and refcode unchanged: blanks for the item, the optional centre,
                        ' the four quantity and unit cells and the optional price pair move i past
                        ' them.
                        Items(i) = "" : i = i + 1
                        If ReportFilters(7) = "Y" Then Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        If ReportFilters(8) = "Y" Then
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                        End If


                    End If
                Else
                    ' Same party: a new refcode brings back the date, reference number and party
                    ' name; a repeated refcode blanks all three.
                    If rstRefCode <> TRecord.Fields("refcode").Value Then
                        If AppGlobals.Comp_CompanyDateType = ReportingDateType Then
                            Items(0) = FindReportingDate(CDate(TRecord.Fields("dated").Value))
                        Else
                            Items(0) = Format(TRecord.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        Items(1) = Trim(TRecord.Fields("refno").Value)
                        i = 2
                        Items(i) = TRecord.Fields("pname").Value : i = i + 1
                    Else
                        Items(0) = ""
                        Items(1) = ""
                        i = 2
                        Items(i) = "" : i = i + 1
                    End If
                    If rstItemCode <> TRecord.Fields("itemcode").Value Or rstRefCode <> TRecord.Fields("refcode").Value Then
                        Items(i) = TRecord.Fields("Iname").Value : i = i + 1

                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(TRecord.Fields("mcname").Value) Then
                                Items(i) = "" : i = i + 1
                            Else
                                ' The same centre rule as for a new party: the figures appear when
                                ' the centre, item or refcode changed, and seven or five blanks
                                ' otherwise, depending on the price flag.
                                If rstMcCode <> TRecord.Fields("mccode").Value Or rstItemCode <> TRecord.Fields("itemcode").Value Or rstRefCode <> TRecord.Fields("refcode").Value Then
                                    Items(i) = TRecord.Fields("mcname").Value : i = i + 1
                                    Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                                    If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                        If TRecord.Fields("qty1").Value > 0 Then
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                        Else
                                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = "" : i = i + 1
                                    End If
                                    If TRecord.Fields("clqty").Value >= 0 Then
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    Else
                                        Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                        Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                        If ReportFilters(8) = "Y" Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                        End If
                                    End If
                                    If ReportFilters(8) = "Y" Then
                                        If TRecord.Fields("clqty").Value >= 0 Then
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value), 2) : i = i + 1
                                        Else
                                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                        End If
                                    End If
                                Else
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    Items(i) = "" : i = i + 1
                                    If ReportFilters(8) = "Y" Then
                                        Items(i) = "" : i = i + 1
                                        Items(i) = "" : i = i + 1
                                    End If
                                End If
                            End If
                        Else
                            ' Without the centre flag, the figures are written straight after the
                            ' item name, with each footer cell starting from 0 and growing by the
                            ' unsigned value shown.
                            Items(i) = FormatNumberDown(TRecord.Fields("opqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("opqty").Value), 2) : i = i + 1
                            If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                                If TRecord.Fields("qty1").Value > 0 Then
                                    Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                                Else
                                    Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                                End If
                            Else
                                Items(i) = "" : i = i + 1
                            End If
                            If TRecord.Fields("clqty").Value >= 0 Then
                                Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clqty").Value), 2) : i = i + 1
                                Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                If ReportFilters(8) = "Y" Then
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                End If
                            Else
                                Items(i) = FormatNumberDown(TRecord.Fields("clqty").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + (CDbl(TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                Items(i) = TRecord.Fields("unit").Value : i = i + 1
                                If ReportFilters(8) = "Y" Then
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value, 2) : i = i + 1
                                End If
                            End If
                            If ReportFilters(8) = "Y" Then
                                If TRecord.Fields("clqty").Value >= 0 Then
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("clqty").Value), 2) : i = i + 1
                                Else
                                    Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1), 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * (TRecord.Fields("clqty").Value * -1)), 2) : i = i + 1
                                End If
                            End If
                        End If

                    Else
                        Items(i) = "" : i = i + 1
                        If ReportFilters(7) = "Y" Then Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        Items(i) = "" : i = i + 1
                        If ReportFilters(8) = "Y" Then
                            Items(i) = "" : i = i + 1
                            Items(i) = "" : i = i + 1
                        End If

                    End If
                End If
                ' Updated after the row is built, so the next record is compared with this one.
                PartyCode = CLng(TRecord.Fields("partycode").Value)
                rstItemCode = CLng(TRecord.Fields("itemcode").Value)
                rstMcCode = CLng(TRecord.Fields("mccode").Value)
                rstRefCode = CLng(TRecord.Fields("refcode").Value)
                ' As in the parameter layout, adjustment cells need a non-null qty1 and the
                ' adjustment flag. The date is dd-MM-yyyy, and Adj. By is the voucher number and
                ' type short name joined by a slash.
                If Not IsDBNull(TRecord.Fields("qty1").Value) Then
                    If ReportFilters(9) = "Y" Then
                        Items(i) = Format(TRecord.Fields("adjdate").Value, "dd-MM-yyyy") : i = i + 1
                        Items(i) = Trim(TRecord.Fields("adjvchno").Value) & "/" & MasterData.Vchtype2ShortName(TRecord.Fields("adjvchtype").Value) : i = i + 1
                        If TRecord.Fields("qty1").Value > 0 Then
                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value), 2) : i = i + 1
                        Else
                            Items(i) = FormatNumberDown(TRecord.Fields("qty1").Value * -1, InventorySettings.QtyDecimal) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("qty1").Value * -1), 2) : i = i + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            ' Adj. Amt. is clamt/opqty times qty1 as stored, rounded to 2 places
                            ' and added to its footer.
                            Items(i) = MathRound(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = MathRound(Throw_Total_Footer(i) + CDbl(TRecord.Fields("clamt").Value / TRecord.Fields("opqty").Value * TRecord.Fields("qty1").Value), 2) : i = i + 1
                        End If
                    End If
                End If


                lst = New ListViewItem(Items)
                ' A line with no method=2 rows carries only the voucher code, series and type in
                ' its Tag.
                If IsDBNull(TRecord.Fields("qty1").Value) Then
                    lst.Tag = TRecord.Fields("Vchcode").Value & ";" & TRecord.Fields("series").Value & ";" & TRecord.Fields("vchtype").Value & ";"
                Else
                    If ReportFilters(9) = "Y" Then
                        lst.Tag = "Challanvchopn;" & TRecord.Fields("vchcode").Value & ";" & TRecord.Fields("series").Value & ";" & TRecord.Fields("vchtype").Value & ";" & TRecord.Fields("adjvchcode").Value & ";" & TRecord.Fields("adjseries").Value & ";" & TRecord.Fields("adjvchtype").Value & ";"
                    ElseIf ReportFilters(7) = "Y" Then
                        ' After the "PurcReturnChallandet" prefix, the fields line up in order
                        ' with the ReportFilters indexes loadPurcReturnChallandet reads: party
                        ' name, centre flag, centre name, series, from, to, item column, item
                        ' name, price flag, refcode.
                        lst.Tag = "PurcReturnChallandet;" & TRecord.Fields("pname").Value & ";Y;" & TRecord.Fields("mcname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & TRecord.Fields("iname").Value & ";" & ReportFilters(8) & ";" & TRecord.Fields("Refcode").Value & ";"
                    Else
                        ' Without the centre flag, the flag field is "N" and the centre name is
                        ' empty, keeping the same field positions.
                        lst.Tag = "PurcReturnChallandet;" & TRecord.Fields("pname").Value & ";N;" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & TRecord.Fields("iname").Value & ";" & ReportFilters(8) & ";" & TRecord.Fields("Refcode").Value & ";"
                    End If
                End If
                MastList.Items.Add(lst)
                TRecord.MoveNext()
            Loop
        End If

' SkipReport is reached by the early GoTo, by the abort GoTo in the parameter layout, and by
' normal fall-through. Every path sets tmpentercnt and reportAbort to True, hides the progress bar
' and lets pending UI messages run.
SkipReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
End Class
