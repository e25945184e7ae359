' Builds a pending-quantity report in a ListView for one reference code, with optional price and
' amount, and adds up per-column footer totals in Throw_Total_Footer. The method first checks a
' refresh guard. It then reads the parameter configuration of the chosen item's group, builds the
' columns and header labels, runs one UNION ALL query over vchitemref, and fills one ListView row
' per result row. Method 1 rows show the ordered quantity. Other rows show the adjusted quantity
' and a running pending balance. Every exit path goes through FinishReport, which closes the
' recordsets, sets the ListView display options and leaves the shared AppGlobals flags set.
Partial Public Class ChallanRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 2 is the item name, 3 and 4 are the from/to dates, 5 is
    ''' the date basis ("Due" or other), 6 is the unit mode ("ALL", "Main", "Alternate", "Sub"), 7
    ''' is the price flag ("Y"), 8 is the reference code, 10 is the MC name, and 12 to 16 are the
    ''' parameter labels. The labels, the list and the footer array are filled in place.
    ''' </summary>
    Public Sub loadPurcReturnChallanItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comp_CompanyDateType is compared with this constant to choose EntryDateFormat over the
        ' fixed "dd-MM-yyyy" format, both in the header and in every date cell.
        Const COMPDBFCE As String = CompanyDateTypeAD
        ' Counts the rows read so far, starting at 1, so that the last row drives the progress bar
        ' to 100.
        Dim bki As Long
        Dim mpobj As MasterConfig.udtMasterItemGrp
        ' Holds the parameter configuration row. It stays open for the whole pass because the
        ' row-filling code reads numberofparameter from its current row, as well as the
        ' column-building code.
        Dim MainPrmdt As ADODB.Recordset
        Dim MsgVar As Integer
        Dim SqlStr As String
        ' Result of the UNION ALL report query. It is closed before each new query and again in
        ' FinishReport.
        Dim Mainrs As ADODB.Recordset
        Dim tmlcodenew As Long
        Dim flds As Integer
        ' Cell buffer for one ListView row; flds is the next cell index to write into it.
        Dim itbl As String()
        Dim lvitm As ListViewItem
        Dim tcntr As Integer
        Dim tmlcode As Long
        Dim series As String
        Dim sqlstring As String
        ' Running-balance state for the adjustment rows. For Main, Alt and Sub, tlmqty2, tlaqty2
        ' and tlsqty2 are first-row flags and tlmqty3, tlaqty3 and tlsqty3 hold the balance. In
        ' single-unit mode, the local tlqty1 is the flag and tlqty2 is the balance.
        Dim tlqty2 As Double
        Dim tlqty1 As Double
        Dim tlqty As Double
        Dim pqty As Double
        Dim tlmqty As Double
        Dim tlaqty As Double
        Dim tlsqty As Double
        Dim paqty1 As Double
        Dim pmqty1 As Double
        Dim psqty1 As Double
        Dim tlmqty2 As Double
        Dim tlaqty2 As Double
        Dim tlsqty2 As Double
        Dim tlmqty3 As Double
        Dim tlaqty3 As Double
        Dim tlsqty3 As Double
        ' With the refresh box ticked and a report already loaded, nothing is rebuilt: the jump to
        ' FinishReport keeps the existing rows and reapplies only the finishing steps.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo FinishReport
        End If
        ' Set before building, so that the next call with refresh ticked takes the early exit
        ' above.
        ReportReload = True
        LableHading.Text = "Pending Pending Purchase Challan (Item Wise) Details with Parameters"
        ' Items and columns are both removed because the column layout depends on the parameter
        ' count and the unit mode, which can change between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header labels, footer labels and the footer total array are handed to clearfooter
        ' before any totals are added. The adding code below resets only blank slots to 0 and
        ' otherwise adds to whatever a slot already holds.
        clearfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        clearfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Turns the item name (filter 2) into its code in master type 6, then into its parent
        ' group code, and loads that item group's settings; only ParameterConfigType is used from
        ' them.
        mpobj = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code((ReportFilters.Item(2)), 6)))
        If mpobj.ParameterConfigType = 0 Then
            ' When the group's ParameterConfigType is 0, the configuration row stored under
            ' itemgrpcode -1 is used.
            SqlStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            ' Otherwise the configuration is taken from the parent group of the selected item,
            ' looked up again from master1 inside the SQL.
            SqlStr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code((ReportFilters.Item(2)), 6) & ")"
        End If
        ' The New recordset is replaced at once by the object that RunSqlQueryReturn returns.
        MainPrmdt = New ADODB.Recordset
        MainPrmdt = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        ' The whole report build runs once per configuration row, because columns, headers, query
        ' and row filling all sit inside this loop. With no configuration row, nothing is added
        ' and only the FinishReport steps run.
        Do While MainPrmdt.EOF = False
            ' These six fixed columns match the first six cells that every row writes: reference,
            ' date, due date, voucher number, type and party.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' A numberofparameter of 1 to 5 adds that many P columns, each headed with its
            ' configured name from p1 to p5; any other value adds none. The row-filling code uses
            ' the same test, so cells stay lined up with their headers.
            If MainPrmdt.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & MainPrmdt.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf MainPrmdt.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & MainPrmdt.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & MainPrmdt.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf MainPrmdt.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & MainPrmdt.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & MainPrmdt.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & MainPrmdt.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf MainPrmdt.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & MainPrmdt.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & MainPrmdt.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & MainPrmdt.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & MainPrmdt.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf MainPrmdt.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & MainPrmdt.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & MainPrmdt.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & MainPrmdt.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & MainPrmdt.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & MainPrmdt.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' Mode "ALL" adds three unit groups in the order Main, Alt, Sub. Every other mode adds
            ' one group, whose unit and quantity come from the unit/qty1 columns of the query.
            If ReportFilters.Item(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' With the price flag "Y", each unit group gets Price and Amount columns after its
                ' Pending column. For example, "ALL" with prices yields 6 columns per group.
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
                ' Single-unit layout used for "Main", "Alternate" and "Sub" alike. Only the SQL
                ' below differs between these modes.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The header date range follows the same date-format rule as the Date and Due Date
            ' cells.
            If AppGlobals.Comp_CompanyDateType = COMPDBFCE Then
                Lbl_Header2.Text = "From : " & EntryDateFormat(CDate(ReportFilters.Item(3))) & " To : " & EntryDateFormat(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' Called after all columns exist, under the report key
            ' "PurcReturnChallanItemwiseParadet".
            LoadlistviewColor("PurcReturnChallanItemwiseParadet", MastList)
            ' Shows filters 12 to 16 as the Para 1 to Para 5 labels.
            Lbl_Header3.Text = "Para 1 : " & ReportFilters.Item(12) & ",Para 2 : " & ReportFilters.Item(13) & ",Para 3 : " & ReportFilters.Item(14) & ",Para 4 : " & ReportFilters.Item(15) & ",Para 5 : " & ReportFilters.Item(16)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)
            ' Gives 41 slots, indexes 0 to 40. The widest row (6 fixed cells, 5 parameters and
            ' three unit groups of 6 with prices) uses 29 of them, indexes 0 to 28.
            ReDim itbl(40)
            tmlcodenew = -1
            series = ""
            ' First half of the UNION ALL: method 1 rows of voucher type 4. Each row carries its
            ' series from tran1 and the item and party names from master1.
            sqlstring = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sqlstring = sqlstring & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "ALL" Then
                ' For method 1 rows, each quantity is the total over all type 4 rows with the same
                ' refcode. The tl* and p* columns are constant 0, so both halves of the union
                ' produce the same columns in the same order.
                sqlstring = sqlstring & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and   ip.refcode= vchitemref.refcode    ) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' Unit names are resolved from the item's v1 (main), v4 (alternate) and v8 (sub)
                ' codes in master1, through the item row of master type 6.
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                sqlstring = sqlstring & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode     ) as aqty1,0 as tlaqty1,0 as paqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and   ip.refcode= vchitemref.refcode    ) as sqty1,0 as tlsqty1,0 as psqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' The single-unit modes all use the aliases qty1, tlqty1, pqty1 and unit, so the
                ' row-filling code reads the same field names whichever unit is chosen.
                sqlstring = sqlstring & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode    ) as qty1,0 as tlqty1,0 as pqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                sqlstring = sqlstring & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode    ) as qty1,0 as tlqty1,0 as pqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode    ) as qty1,0 as tlqty1,0 as pqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' Amount for method 1 rows is the total amount of all type 4 rows of the same refcode;
            ' tlamt is 0 here.
            sqlstring = sqlstring & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode   ) as amt,0 as tlamt"
            ' Filter 5 set to "Due" filters on duedate, otherwise on dated. Both use the inclusive
            ' range from filters 3 and 4, converted by FormatSqlDate.
            If ReportFilters.Item(5) = "Due" Then
                sqlstring = sqlstring & "  from vchitemref where  method=1  and vchtype in(4)  "
                sqlstring = sqlstring & "  and duedate>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sqlstring = sqlstring & "  from vchitemref where  method=1 and   vchtype in(4)  "
                sqlstring = sqlstring & "  and dated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' Only one reference code is reported. Val turns non-numeric text into 0, so such a
            ' filter selects refcode 0.
            sqlstring = sqlstring & "  and refcode =" & Val(ReportFilters.Item(8)) & "   "
            ' Every selected non-aggregate column is listed here, so rows with identical values in
            ' all of them collapse into one output row.
            sqlstring = sqlstring & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype  "
            ' UNION ALL keeps rows from both halves even when they are identical. The column lists
            ' must match in count and order.
            sqlstring = sqlstring & " union all "
            ' Second half: method 2 rows of any voucher type, with the same series, item and party
            ' lookups as the first half.
            sqlstring = sqlstring & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sqlstring = sqlstring & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "ALL" Then
                ' Here the quantity is the negated total over every row of the refcode, of any
                ' type or method, and tl and p hold the same total unsigned. These subqueries
                ' depend only on refcode and one refcode is filtered, so every method 2 row
                ' carries the same three numbers.
                sqlstring = sqlstring & " (select sum(Mainqty)*-1 from vchitemref as ip where   ip.refcode= vchitemref.refcode    ) as mqty1,"
                sqlstring = sqlstring & " (select sum(Mainqty) from vchitemref as ip where   ip.refcode= vchitemref.refcode   ) as tlmqty1,"
                sqlstring = sqlstring & " (select sum(Mainqty) from vchitemref as ip where   ip.refcode= vchitemref.refcode   ) as pmqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                sqlstring = sqlstring & " (select sum(AltQty)*-1 from vchitemref as ip where   ip.refcode= vchitemref.refcode    ) as aqty1,"
                sqlstring = sqlstring & " (select sum(AltQty) from vchitemref as ip where    ip.refcode= vchitemref.refcode   ) as tlaqty1,"
                sqlstring = sqlstring & " (select sum(AltQty) from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as paqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sqlstring = sqlstring & " (select sum(SubQty)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as sqty1,"
                sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip    where  ip.refcode= vchitemref.refcode  ) as tlsqty1,"
                sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip    where  ip.refcode= vchitemref.refcode   ) as psqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Same negated/unsigned pair as in "ALL" mode, but for the one chosen unit under
                ' the single-unit aliases.
                sqlstring = sqlstring & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.refcode= vchitemref.refcode   ) as qty1,"
                sqlstring = sqlstring & " (select sum(Mainqty) from vchitemref as ip where ip.refcode= vchitemref.refcode     ) as tlqty1,"
                sqlstring = sqlstring & " (select sum(Mainqty) from vchitemref as ip where  ip.refcode= vchitemref.refcode    ) as pqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                sqlstring = sqlstring & " (select sum(AltQty)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as qty1,"
                sqlstring = sqlstring & " (select sum(AltQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode   ) as tlqty1,"
                sqlstring = sqlstring & " (select sum(AltQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode    ) as pqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                sqlstring = sqlstring & " (select sum(SubQty)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as qty1,"
                sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode   ) as tlqty1,"
                sqlstring = sqlstring & " (select sum(SubQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode   ) as pqty1,"
                sqlstring = sqlstring & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated total amount and tlamt the positive total for the refcode. The
            ' row-filling code divides tlamt by the total quantity to get a unit price.
            sqlstring = sqlstring & " (select sum(amount)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode  ) as amt,"
            sqlstring = sqlstring & " (select sum(amount) from vchitemref as ip where      ip.refcode= vchitemref.refcode ) as tlamt"
            If ReportFilters.Item(5) = "Due" Then
                ' The date rule is the same as in the first half, but there is no vchtype filter
                ' for method 2 rows.
                sqlstring = sqlstring & "  from vchitemref where method=2   "
                sqlstring = sqlstring & "  and duedate>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sqlstring = sqlstring & "  from vchitemref where method=2   "
                sqlstring = sqlstring & "  and dated>=" & FormatSqlDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & FormatSqlDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            sqlstring = sqlstring & " and refcode =" & Val(ReportFilters.Item(8)) & "  "
            ' Sorting by date and then voucher mixes method 1 and method 2 rows in time order. The
            ' running pending balance is built in this order.
            sqlstring = sqlstring & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"
            ' Running balances and first-row flags restart for each configuration pass.
            tlqty2 = 0
            tlqty1 = 0
            tlqty = 0
            pqty = 0
            tlmqty3 = 0
            tlmqty2 = 0
            tlmqty = 0
            pmqty1 = 0
            tlaqty3 = 0
            tlaqty2 = 0
            tlaqty = 0
            paqty1 = 0
            tlsqty3 = 0
            tlsqty2 = 0
            tlsqty = 0
            psqty1 = 0
            ' Closes a result left open by an earlier configuration pass before the variable is
            ' reused.
            If Mainrs IsNot Nothing AndAlso Mainrs.State = ADODB.ObjectStateEnum.adStateOpen Then Mainrs.Close()
            Mainrs = New ADODB.Recordset
            Mainrs = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
            ' bki starts at 1 so that the first row already shows progress. For example, with 4
            ' rows the bar reads 25, 50, 75, 100.
            bki = 1
            Do While Mainrs.EOF = False
                ' Checked before each row. Jumping out leaves the rows added so far in the list
                ' and skips the remaining rows.
                If AppGlobals.reportAbort = True Then
                    GoTo FinishReport
                End If
                PrgressBar.Value = CInt((bki / Mainrs.RecordCount) * 100)
                bki = bki + 1
                ' Blanks slots 0 to 37 so that a previous row's values cannot leak into cells this
                ' row leaves untouched, since every row uses at most slots 0 to 28.
                itbl(0) = ""
                itbl(1) = ""
                itbl(2) = ""
                itbl(3) = ""
                itbl(4) = ""
                itbl(5) = ""
                itbl(6) = ""
                itbl(7) = ""
                itbl(8) = ""
                itbl(9) = ""
                itbl(10) = ""
                itbl(11) = ""
                itbl(12) = ""
                itbl(13) = ""
                itbl(14) = ""
                itbl(15) = ""
                itbl(16) = ""
                itbl(17) = ""
                itbl(18) = ""
                itbl(19) = ""
                itbl(20) = ""
                itbl(21) = ""
                itbl(22) = ""
                itbl(23) = ""
                itbl(24) = ""
                itbl(25) = ""
                itbl(26) = ""
                itbl(27) = ""
                itbl(28) = ""
                itbl(29) = ""
                itbl(30) = ""
                itbl(31) = ""
                itbl(32) = ""
                itbl(33) = ""
                itbl(34) = ""
                itbl(35) = ""
                itbl(36) = ""
                itbl(37) = ""

                ' flds is the column cursor: every cell written advances it. It also serves as the
                ' index into Throw_Total_Footer, so each total lands under its own column.
                flds = 0
                ' Method 1 rows fill Ord. Qty and leave Adj. and Pending blank; every other method
                ' is filled by the adjustment branch below.
                If Mainrs.Fields("method").Value = 1 Then
                    itbl(flds) = Mainrs.Fields("refno").Value
                    flds = flds + 1
                    ' Dates use EntryDateFormat when the company date type matches the constant,
                    ' otherwise the fixed "dd-MM-yyyy" pattern.
                    If AppGlobals.Comp_CompanyDateType = COMPDBFCE Then
                        itbl(flds) = EntryDateFormat(CDate(Mainrs.Fields("dated").Value))
                    Else
                        itbl(flds) = Format(Mainrs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    flds = flds + 1

                    If AppGlobals.Comp_CompanyDateType = COMPDBFCE Then
                        itbl(flds) = EntryDateFormat(CDate(Mainrs.Fields("duedate").Value))
                    Else
                        itbl(flds) = Format(Mainrs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    flds = flds + 1

                    ' A negative vchcode shows the reference number in the Vch. No. column instead
                    ' of the voucher number.
                    If Mainrs.Fields("vchcode").Value < 0 Then
                        itbl(flds) = Trim(Mainrs.Fields("refno").Value)
                        flds = flds + 1
                    Else
                        itbl(flds) = Trim(Mainrs.Fields("vchno").Value)
                        flds = flds + 1
                    End If
                    ' The voucher type code is shown through MasterData.Vchtype2ShortName.
                    itbl(flds) = MasterData.Vchtype2ShortName(Mainrs.Fields("vchtype").Value)
                    flds = flds + 1
                    itbl(flds) = Mainrs.Fields("pname").Value
                    flds = flds + 1
                    ' Repeats the header test on numberofparameter, so the same number of para
                    ' cells is written as P columns were added.
                    If MainPrmdt.Fields("numberofparameter").Value = 1 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 2 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 3 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para3").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 4 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para3").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para4").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 5 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para3").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para4").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para5").Value
                        flds = flds + 1
                    End If

                    ' "ALL" writes the Main, Alt and Sub groups in header order. Each group writes
                    ' the same number of cells as it has columns.
                    If ReportFilters.Item(6) = "ALL" Then
                        itbl(flds) = Mainrs.Fields("munit").Value
                        flds = flds + 1
                        ' A null quantity leaves the cell blank, keeps the footer unchanged and
                        ' still advances the cursor, so later cells stay aligned.
                        If IsDBNull(Mainrs.Fields("mqty1").Value) Then
                            itbl(flds) = ""
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("mqty1").Value, 2)
                            ' A blank footer slot is first set to 0, so the CDbl on the next step
                            ' never receives an empty string, which would fail to convert.
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            ' The footer for Ord. Qty adds this row's quantity, passed through GCS
                            ' with 2, back into the same slot.
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("mqty1").Value), 2)
                            flds = flds + 1
                        End If
                        ' Adj. Qty and Pending Qty stay blank for method 1 rows.
                        itbl(flds) = ""
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        ' The Price cell is blank when the quantity is null. The Amount cell is
                        ' still written and added to the footer in every case.
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(Mainrs.Fields("mqty1").Value) Then
                                itbl(flds) = ""
                                flds = flds + 1
                            Else
                                ' Unit price = total amount / total quantity. For example, amt 500
                                ' and mqty1 20 give 25.
                                itbl(flds) = GCS((Mainrs.Fields("amt").Value) / (Mainrs.Fields("mqty1").Value), 2)
                                flds = flds + 1
                            End If
                            ' The same amt goes into the Amount column of each unit group. Each
                            ' group's footer slot adds it separately.
                            itbl(flds) = GCS(Mainrs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("amt").Value), 2)
                            flds = flds + 1
                        End If
                        ' Alt group: same steps as the Main group, driven by aqty1 and aunit.
                        itbl(flds) = Mainrs.Fields("aunit").Value
                        flds = flds + 1
                        If IsDBNull(Mainrs.Fields("aqty1").Value) Then
                            itbl(flds) = ""
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("aqty1").Value), 2)
                            flds = flds + 1
                        End If
                        itbl(flds) = ""
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(Mainrs.Fields("aqty1").Value) Then
                                itbl(flds) = ""
                                flds = flds + 1
                            Else
                                itbl(flds) = GCS((Mainrs.Fields("amt").Value) / (Mainrs.Fields("aqty1").Value), 2)
                                flds = flds + 1
                            End If

                            itbl(flds) = GCS(Mainrs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("amt").Value), 2)
                            flds = flds + 1
                        End If
                        ' Sub group: same steps again, driven by sqty1 and sunit.
                        itbl(flds) = Mainrs.Fields("sunit").Value
                        flds = flds + 1
                        If IsDBNull(Mainrs.Fields("sqty1").Value) Then
                            itbl(flds) = ""
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("sqty1").Value), 2)
                            flds = flds + 1
                        End If
                        itbl(flds) = ""
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(Mainrs.Fields("sqty1").Value) Then
                                itbl(flds) = ""
                                flds = flds + 1
                            Else
                                itbl(flds) = GCS((Mainrs.Fields("amt").Value) / (Mainrs.Fields("sqty1").Value), 2)
                                flds = flds + 1
                            End If
                            itbl(flds) = GCS(Mainrs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("amt").Value), 2)
                            flds = flds + 1
                        End If
                    Else
                        ' The single-unit modes read the unit/qty1 aliases, whichever unit the SQL
                        ' chose.
                        itbl(flds) = Mainrs.Fields("unit").Value
                        flds = flds + 1
                        If IsDBNull(Mainrs.Fields("qty1").Value) Then
                            itbl(flds) = ""
                            flds = flds + 1
                        Else
                            ' Ord. Qty and its footer for the chosen unit; the two cells after it
                            ' (Adj. and Pending) stay blank.
                            itbl(flds) = GCS(Mainrs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If

                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("qty1").Value), 2)
                            flds = flds + 1
                        End If
                        itbl(flds) = ""
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        ' Price = amt / qty1 and Amount = amt, following the same null rule as in
                        ' "ALL" mode.
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(Mainrs.Fields("qty1").Value) Then
                                itbl(flds) = ""
                                flds = flds + 1
                            Else
                                itbl(flds) = GCS((Mainrs.Fields("amt").Value) / (Mainrs.Fields("qty1").Value), 2)
                                flds = flds + 1
                            End If

                            itbl(flds) = GCS(Mainrs.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("amt").Value), 2)
                            flds = flds + 1
                        End If
                    End If

                    ' The whole buffer becomes one item: the first slot is its text and the
                    ' remaining slots become its subitems.
                    lvitm = New ListViewItem(itbl)

                    ' The Tag holds vchcode, series and vchtype, each followed by a semicolon, so
                    ' that code reading the selected row can split it on ";".
                    lvitm.Tag = Mainrs.Fields("vchcode").Value & ";" & Mainrs.Fields("series").Value & ";" & Mainrs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitm)
                Else

                    ' Adjustment rows fill the same six fixed cells and para cells as method 1
                    ' rows, starting again at flds 0.
                    itbl(flds) = Mainrs.Fields("refno").Value
                    flds = flds + 1
                    If AppGlobals.Comp_CompanyDateType = COMPDBFCE Then
                        itbl(flds) = EntryDateFormat(CDate(Mainrs.Fields("dated").Value))
                    Else
                        itbl(flds) = Format(Mainrs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    flds = flds + 1
                    If AppGlobals.Comp_CompanyDateType = COMPDBFCE Then
                        itbl(flds) = EntryDateFormat(CDate(Mainrs.Fields("duedate").Value))
                    Else
                        itbl(flds) = Format(Mainrs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    flds = flds + 1

                    ' Same rule as method 1 rows: a negative vchcode shows the reference number in
                    ' the Vch. No. column.
                    If Mainrs.Fields("vchcode").Value < 0 Then
                        itbl(flds) = Trim(Mainrs.Fields("refno").Value)
                        flds = flds + 1
                    Else
                        itbl(flds) = Trim(Mainrs.Fields("vchno").Value)
                        flds = flds + 1
                    End If
                    itbl(flds) = MasterData.Vchtype2ShortName(Mainrs.Fields("vchtype").Value)
                    flds = flds + 1
                    itbl(flds) = Mainrs.Fields("pname").Value
                    flds = flds + 1
                    ' Para cells follow the same numberofparameter test as the headers.
                    If MainPrmdt.Fields("numberofparameter").Value = 1 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 2 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 3 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para3").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 4 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para3").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para4").Value
                        flds = flds + 1
                    ElseIf MainPrmdt.Fields("numberofparameter").Value = 5 Then
                        itbl(flds) = Mainrs.Fields("para1").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para2").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para3").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para4").Value
                        flds = flds + 1
                        itbl(flds) = Mainrs.Fields("para5").Value
                        flds = flds + 1
                    End If

                    ' For adjustment rows, Ord. Qty stays blank, Adj. Qty shows the adjusted
                    ' quantity and Pending shows the running balance.
                    If ReportFilters.Item(6) = "ALL" Then
                        itbl(flds) = Mainrs.Fields("munit").Value
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        ' The negated SQL quantity is shown without its sign, and the same
                        ' unsigned value is added to the footer. For example, -12 is shown and
                        ' totalled as 12.
                        If Mainrs.Fields("mqty1").Value < 0 Then
                            itbl(flds) = GCS(Mainrs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("mqty1").Value * -1), 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("mqty1").Value), 2)
                            flds = flds + 1
                        End If

                        ' A null total quantity seeds the balance with 0.
                        If IsDBNull(Mainrs.Fields("tlmqty1").Value) Then
                            pmqty1 = 0
                        Else
                            pmqty1 = Mainrs.Fields("tlmqty1").Value
                        End If
                        ' The first adjustment row in this pass seeds the balance with total +
                        ' mqty1; each later row adds its mqty1 to the previous balance. For
                        ' example, tlmqty1 40 and mqty1 -40 give 0, and a second such row gives
                        ' -40.
                        If tlmqty2 = 0 Then
                            tlmqty3 = pmqty1 + Mainrs.Fields("mqty1").Value
                            tlmqty2 = 1
                        Else
                            tlmqty = tlmqty3 + Mainrs.Fields("mqty1").Value
                            tlmqty3 = tlmqty
                        End If

                        ' The balance is shown without its sign (for example -40 is shown as 40)
                        ' and is never added to any footer.
                        If tlmqty3 < 0 Then
                            itbl(flds) = GCS(tlmqty3 * -1, 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(tlmqty3, 2)
                            flds = flds + 1
                        End If

                        ' With prices, Price = tlamt / tlmqty1 and Amount = that price × -mqty1.
                        If ReportFilters.Item(7) = "Y" Then
                            itbl(flds) = GCS((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlmqty1").Value), 2)
                            flds = flds + 1
                            ' For example, tlamt 1000, tlmqty1 40 and mqty1 -40 give a price of 25
                            ' and an amount of 25 × 40 = 1000. Because mqty1 is the negated
                            ' tlmqty1, the amount works out to tlamt.
                            itbl(flds) = GCS(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlmqty1").Value)) * (Mainrs.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If

                            ' Adds the same computed amount to the Amount footer, after resetting
                            ' a blank slot to 0.
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlmqty1").Value)) * (Mainrs.Fields("mqty1").Value * -1)), 2)
                            flds = flds + 1
                        End If
                        ' Alt group of an adjustment row: the same steps as Main, using aqty1,
                        ' tlaqty1 and its own flag and balance.
                        itbl(flds) = Mainrs.Fields("aunit").Value
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        ' The signed aqty1 is shown and totalled without its sign.
                        If Mainrs.Fields("aqty1").Value < 0 Then
                            itbl(flds) = GCS(Mainrs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If

                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("aqty1").Value * -1), 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If

                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("aqty1").Value), 2)
                            flds = flds + 1
                        End If

                        If IsDBNull(Mainrs.Fields("tlaqty1").Value) Then
                            paqty1 = 0
                        Else
                            paqty1 = Mainrs.Fields("tlaqty1").Value
                        End If
                        ' tlaqty2 is the Alt group's own first-row flag, so each unit's balance is
                        ' seeded independently on its first adjustment row.
                        If tlaqty2 = 0 Then
                            tlaqty3 = paqty1 + Mainrs.Fields("aqty1").Value
                            tlaqty2 = 1
                        Else
                            tlaqty = tlaqty3 + Mainrs.Fields("aqty1").Value
                            tlaqty3 = tlaqty
                        End If

                        If tlaqty3 < 0 Then
                            itbl(flds) = GCS(tlaqty3 * -1, 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(tlaqty3, 2)
                            flds = flds + 1
                        End If

                        ' Alt price and amount use tlamt with the Alt quantities, so the same
                        ' total amount is spread over a different unit.
                        If ReportFilters.Item(7) = "Y" Then
                            itbl(flds) = GCS((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlaqty1").Value), 2)
                            flds = flds + 1
                            itbl(flds) = GCS(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlaqty1").Value)) * (Mainrs.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlaqty1").Value)) * (Mainrs.Fields("aqty1").Value * -1)), 2)
                            flds = flds + 1
                        End If
                        ' Sub group of an adjustment row: the same steps, using sqty1, tlsqty1,
                        ' tlsqty2 and tlsqty3.
                        itbl(flds) = Mainrs.Fields("sunit").Value
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        If Mainrs.Fields("sqty1").Value < 0 Then
                            itbl(flds) = GCS(Mainrs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("sqty1").Value * -1), 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("sqty1").Value), 2)
                            flds = flds + 1
                        End If

                        If IsDBNull(Mainrs.Fields("tlsqty1").Value) Then
                            psqty1 = 0
                        Else
                            psqty1 = Mainrs.Fields("tlsqty1").Value
                        End If
                        ' The first Sub adjustment row seeds from tlsqty1 + sqty1; later rows add
                        ' sqty1 to tlsqty3.
                        If tlsqty2 = 0 Then
                            tlsqty3 = psqty1 + Mainrs.Fields("sqty1").Value
                            tlsqty2 = 1
                        Else
                            tlsqty = tlsqty3 + Mainrs.Fields("sqty1").Value
                            tlsqty3 = tlsqty
                        End If

                        If tlsqty3 < 0 Then
                            itbl(flds) = GCS(tlsqty3 * -1, 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(tlsqty3, 2)
                            flds = flds + 1
                        End If

                        ' Sub price and amount, following the same formula as the Main and Alt
                        ' groups.
                        If ReportFilters.Item(7) = "Y" Then
                            itbl(flds) = GCS((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlsqty1").Value), 2)
                            flds = flds + 1
                            itbl(flds) = GCS(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlsqty1").Value)) * (Mainrs.Fields("sqty1").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlsqty1").Value)) * (Mainrs.Fields("sqty1").Value * -1)), 2)
                            flds = flds + 1
                        End If
                    Else
                        ' Single-unit adjustment row: unit, blank Ord. Qty, then Adj. Qty, running
                        ' Pending and the optional price and amount.
                        itbl(flds) = Mainrs.Fields("unit").Value
                        flds = flds + 1
                        itbl(flds) = ""
                        flds = flds + 1
                        ' The negated qty1 is shown and totalled without its sign.
                        If Mainrs.Fields("qty1").Value < 0 Then
                            itbl(flds) = GCS(Mainrs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("qty1").Value * -1), 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(Mainrs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(Mainrs.Fields("qty1").Value), 2)
                            flds = flds + 1
                        End If

                        ' pqty takes the SQL column tlqty1, with 0 for null. The local Double
                        ' named tlqty1 below is a different value: it only acts as the first-row
                        ' flag.
                        If IsDBNull(Mainrs.Fields("tlqty1").Value) Then
                            pqty = 0
                        Else
                            pqty = Mainrs.Fields("tlqty1").Value
                        End If
                        ' The first row seeds tlqty2 with pqty + qty1; later rows add qty1 to
                        ' tlqty2. tlqty is only a temporary value.
                        If tlqty1 = 0 Then
                            tlqty2 = pqty + Mainrs.Fields("qty1").Value
                            tlqty1 = 1
                        Else
                            tlqty = tlqty2 + Mainrs.Fields("qty1").Value
                            tlqty2 = tlqty
                        End If

                        ' The balance is shown without its sign, and the Pending column gets no
                        ' footer total.
                        If tlqty2 < 0 Then
                            itbl(flds) = GCS(tlqty2 * -1, 2)
                            flds = flds + 1
                        Else
                            itbl(flds) = GCS(tlqty2, 2)
                            flds = flds + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' Price = tlamt / tlqty1 from the SQL row; the amount multiplies it by
                            ' -qty1, and the footer adds the same amount.
                            itbl(flds) = GCS((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlqty1").Value), 2)
                            flds = flds + 1
                            itbl(flds) = GCS(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlqty1").Value)) * (Mainrs.Fields("qty1").Value * -1), 2)

                            If Len(Trim(Throw_Total_Footer(flds))) = 0 Then
                                Throw_Total_Footer(flds) = 0
                            End If
                            Throw_Total_Footer(flds) = GCS(CDbl(Throw_Total_Footer(flds)) + CDbl(((Mainrs.Fields("tlamt").Value) / (Mainrs.Fields("tlqty1").Value)) * (Mainrs.Fields("qty1").Value * -1)), 2)
                            flds = flds + 1
                        End If
                    End If

                    ' Built and tagged the same way as method 1 rows, so the Tag format does not
                    ' depend on the row kind.
                    lvitm = New ListViewItem(itbl)

                    lvitm.Tag = Mainrs.Fields("vchcode").Value & ";" & Mainrs.Fields("series").Value & ";" & Mainrs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitm)
                End If
                ' Advances to the next result row; the loop ends at EOF or when reportAbort is
                ' found True.
                Mainrs.MoveNext()
            Loop
            ' Moves to the next configuration row, if any, which runs the whole build again.
            MainPrmdt.MoveNext()
        Loop

' Reached after a normal finish, on abort, or from the refresh guard. The recordset close steps
' check for Nothing because the guard path jumps here before any recordset exists.
FinishReport:
        If Mainrs IsNot Nothing AndAlso Mainrs.State = ADODB.ObjectStateEnum.adStateOpen Then Mainrs.Close()
        If MainPrmdt IsNot Nothing AndAlso MainPrmdt.State = ADODB.ObjectStateEnum.adStateOpen Then MainPrmdt.Close()
        ' Display options are applied on every exit path, including the refresh guard path where
        ' the list is not rebuilt.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both flags are left True. Rows are only added while reportAbort is False, so it has to
        ' be False again before the next run, or the loop stops at its first row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' Hides the progress bar and lets pending window messages run so the finished list
        ' repaints.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
