' Builds a ListView report of purchase challan lines for one item and one reference code, showing
' the item group's parameter columns and quantities in main, alternate and sub units. The method
' reads the parameter layout for the item's parent group and adds the list columns to match. It
' then fills the header labels and runs a two-part union query over vchitemref. Each returned row
' becomes a list line, and its column totals are added into the caller's footer array. Method-1
' rows fill the ordered columns, while method-2 rows fill the adjusted and running pending
' columns. AppGlobals.reportAbort, AppGlobals.tmpentercnt and the ByRef ReportReload flag
' coordinate each run with the calling form.
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters indexes used here: 2 is the item name, 3 and 4 are the from and to dates, and
    ''' 5 set to "Due" filters on due date (anything else filters on voucher date). Index 6 is the
    ''' unit mode ("ALL", "Main", "Alternate" or "Sub"), 7 set to "Y" adds Price and Amount columns,
    ''' and 8 is the reference code. Indexes 10 and 12–16 are only echoed in headers.
    ''' Throw_Total_Footer is indexed by column position, and the row loop adds into its slots
    ''' without resetting them.
    ''' </summary>
    Public Sub loadPurcChallanItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The shared services are held in locals: query_exec runs SQL, master_svc maps names,
        ' codes and voucher types, and master_cls loads item group settings.
        Dim query_exec As GALRAZO.ExecuteQuery = QueryExecutor
        Dim master_cls As GALRAZO.MasterConfig = MasterSettings
        Dim master_svc As GALRAZO.MasterService = MasterData
        ' 1-based count of data rows processed, used only to compute the progress bar value.
        Dim Rcount As Integer
        ' When the refresh box is ticked and ReportReload is already True from an earlier call,
        ' nothing is rebuilt. The method only runs the same cleanup as its normal end, so the
        ' existing list stays on screen. The And here is not short-circuiting, so both sides are
        ' always read.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo End1
        End If
        ' Marking the report as loaded means the next call made with the refresh box ticked takes
        ' the early exit above.
        ReportReload = True
        Dim Str As String
        Dim ThisItmGrp As MasterConfig.udtMasterItemGrp
        Dim itm As ADODB.Recordset
        LableHading.Text = "Pending Pending Purchase Challan (Item Wise) Details with Parameters"
        ' Both rows and columns are cleared because the column set depends on the item group and
        ' the filters, and it is rebuilt from scratch below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' format3 receives the header labels, footer labels and the footer array before any row
        ' totals are added to that array.
        Call format3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call format3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Resolves the item group settings in three steps. The item name in ReportFilters(2)
        ' becomes its master code, that code becomes its parent group code, and the parent group
        ' code loads the group record. Only ParameterConfigType from that record is used below.
        ThisItmGrp = master_cls.LoadItemGrpMaster(master_svc.MasterCode2ParGrpCode(master_svc.MasterName2Code(ReportFilters(2), 6, 0)))
        ' When ParameterConfigType is 0, the query asks for item group code -1, so parameter
        ' columns come only from a parameterconfig row stored under -1. If no such row exists, itm
        ' is empty and the outer loop never runs, leaving the list with no columns or rows. Any
        ' other type uses the parameterconfig row of the item's parent group, found through
        ' master1.
        If ThisItmGrp.ParameterConfigType = 0 Then
            Str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            Str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & master_svc.MasterName2Code(ReportFilters(2), 6, 0) & ")"
        End If
        ' itm holds the parameter layout. Its numberofparameter field is read again for every data
        ' row below, so the cursor must stay on the current config row until the inner loop
        ' finishes.
        itm = New ADODB.Recordset
        itm = query_exec.RunSqlQueryReturn(Str, 1)
        ' Runs one pass per parameterconfig row. Each pass appends a full column set, builds and
        ' runs the data query, and adds its rows before moving to the next config row. With a
        ' single config row, the list gets exactly one column set.
        Do While itm.EOF = False

            ' The six fixed columns occupy positions 0–5, and both row branches below fill those
            ' six positions in the same order: ref no, date, due date, voucher no, type, party.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)

            ' Adds as many P columns as numberofparameter says, each titled "Pn(" plus that
            ' config's pn name plus ")". Values outside 1–5 add no parameter column, and the row
            ' code then writes no parameter cells, so columns and cells stay aligned.
            If itm.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & itm.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf itm.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & itm.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & itm.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf itm.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & itm.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & itm.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & itm.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf itm.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & itm.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & itm.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & itm.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & itm.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf itm.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & itm.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & itm.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & itm.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & itm.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & itm.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If

            ' In "ALL" mode, each unit gets its own block of unit, ordered, adjusted and pending
            ' columns, plus an optional price and amount pair. Any other mode shows one such block
            ' for the chosen unit. Adding or moving a column here needs the same change in both
            ' row branches and in the SQL aliases. For example, 5 parameters with "ALL" and prices
            ' on give 6 + 5 + 3 × 6 = 29 columns, indices 0–28.
            If ReportFilters(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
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

            ' The date range header uses the company's alternate calendar when
            ' Comp_CompanyDateType equals AltDateType, and dd-MM-yyyy otherwise. ReportFilters(3)
            ' and (4) must be text CDate can convert, or this line throws.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header2.Text = "From : " & ConvertToAltDate(CDate(ReportFilters(3))) & " To : " & ConvertToAltDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' These header lines echo filter values as given. ReportFilters(10) and 12–16 are only
            ' displayed here and never enter the query below.
            Lbl_Header3.Text = "Para 1 : " & ReportFilters(12) & ",Para 2 : " & ReportFilters(13) & ",Para 3 : " & ReportFilters(14) & ",Para 4 : " & ReportFilters(15) & ",Para 5 : " & ReportFilters(16)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            ' inc is the write cursor into StrArr and also the index into Throw_Total_Footer. That
            ' shared index keeps each footer total under the column it belongs to.
            Dim inc As Integer
            ' StrArr(40) has 41 slots. The widest layout above uses indices 0–28, so the reset of
            ' slots 0–37 clears every slot a row can write.
            Dim StrArr(40) As String
            Dim SNo As Long = -1
            Dim prevChallan As String = ""

            ' First half of the union: method 1 rows with voucher type 4, one per grouped challan
            ' line. Each quantity sub-select sums that quantity over every type-4 row with the
            ' same refcode. The tl and p columns are fixed at 0 so both halves return the same
            ' column list. Series, item name, party name and unit names come from correlated
            ' sub-selects on tran1 and master1.
            Str = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Str = Str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)  and   ip.refcode= vchitemref.refcode    ) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the master1 name whose code is stored in the item's v1 field
                ' (v4 for alternate, v8 for sub), looking only at masters of mastertype 6.
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode     ) as aqty1,0 as tlaqty1,0 as paqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)  and   ip.refcode= vchitemref.refcode    ) as sqty1,0 as tlsqty1,0 as psqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes alias the chosen quantity to qty1, tlqty1 and pqty1 and
                ' its unit name to unit. This lets the row code read the same field names for
                ' Main, Alternate and Sub.
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode    ) as qty1,0 as tlqty1,0 as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Str = Str & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode    ) as qty1,0 as tlqty1,0 as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Str = Str & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode    ) as qty1,0 as tlqty1,0 as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the summed amount of the same type-4 rows for the refcode. tlamt is 0 here
            ' only so the column count matches the second half.
            Str = Str & " (select sum(amount) from vchitemref as ip where ip.vchtype in(4)   and ip.refcode= vchitemref.refcode   ) as amt,0 as tlamt"

            ' A "Due" filter compares duedate, and anything else compares the voucher date. Both
            ' bounds are inclusive, and both are values from CalFromDate spliced as text into the
            ' SQL.
            If ReportFilters(5) = "Due" Then
                Str = Str & "  from vchitemref where  method=1  and vchtype in(4)  "
                Str = Str & "  and duedate>=" & CalFromDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CalFromDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Str = Str & "  from vchitemref where  method=1 and   vchtype in(4)  "
                Str = Str & "  and dated>=" & CalFromDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CalFromDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Val turns ReportFilters(8) into the single refcode reported, and non-numeric text
            ' becomes 0. Because every returned row then shares one refcode, each correlated sum
            ' gives the same value on every row of the same half.
            Str = Str & "  and refcode =" & Val(ReportFilters(8)) & "   "
            ' Grouping on every selected base column folds identical vchitemref rows into a single
            ' line.
            Str = Str & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype  "

            ' UNION ALL keeps rows from both halves even when identical, and the ORDER BY at the
            ' end sorts the combined result.
            Str = Str & " union all "
            ' Second half: method 2 rows of any voucher type for the same refcode. Each quantity
            ' column is the negated sum over every row with that refcode, while the tl and p
            ' columns hold the plain sum. So on each row qty1 equals -tlqty1; a sum of 60 gives
            ' qty1 -60 and tlqty1 60.
            Str = Str & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Str = Str & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                Str = Str & " (select sum(Mainqty)*-1 from vchitemref as ip where   ip.refcode= vchitemref.refcode    ) as mqty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where   ip.refcode= vchitemref.refcode   ) as tlmqty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where   ip.refcode= vchitemref.refcode   ) as pmqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                Str = Str & " (select sum(AltQty)*-1 from vchitemref as ip where   ip.refcode= vchitemref.refcode    ) as aqty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where    ip.refcode= vchitemref.refcode   ) as tlaqty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as paqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                Str = Str & " (select sum(SubQty)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as sqty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip    where  ip.refcode= vchitemref.refcode  ) as tlsqty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip    where  ip.refcode= vchitemref.refcode   ) as psqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                Str = Str & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.refcode= vchitemref.refcode   ) as qty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where ip.refcode= vchitemref.refcode     ) as tlqty1,"
                Str = Str & " (select sum(Mainqty) from vchitemref as ip where  ip.refcode= vchitemref.refcode    ) as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Str = Str & " (select sum(AltQty)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as qty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode   ) as tlqty1,"
                Str = Str & " (select sum(AltQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode    ) as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Str = Str & " (select sum(SubQty)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode   ) as qty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode   ) as tlqty1,"
                Str = Str & " (select sum(SubQty) from vchitemref as ip where     ip.refcode= vchitemref.refcode   ) as pqty1,"
                Str = Str & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the negated sum of amount over every row with the refcode, and tlamt is the
            ' plain sum. The row code uses tlamt divided by the tl quantity as the unit price for
            ' these rows.
            Str = Str & " (select sum(amount)*-1 from vchitemref as ip where  ip.refcode= vchitemref.refcode  ) as amt,"
            Str = Str & " (select sum(amount) from vchitemref as ip where      ip.refcode= vchitemref.refcode ) as tlamt"
            If ReportFilters(5) = "Due" Then
                Str = Str & "  from vchitemref where method=2   "
                Str = Str & "  and duedate>=" & CalFromDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & CalFromDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Str = Str & "  from vchitemref where method=2   "
                Str = Str & "  and dated>=" & CalFromDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & CalFromDate(CDate(ReportFilters(4)), 0, False) & ""
            End If

            Str = Str & " and refcode =" & Val(ReportFilters(8)) & "  "

            ' Sorting by date and then voucher fixes the order in which the running pending
            ' balance below accumulates.
            Str = Str & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

            ' These doubles carry the running pending balance per unit. tlqty1, tlqty7, tlqty13
            ' and tlqty10 are first-row flags; tlqty3, tlqty6, tlqty12 and tlqty11 are the
            ' balances; the rest hold scratch values. Declared with initializers inside the outer
            ' loop, they reset to 0 for each config row but persist across data rows.
            Dim tlqty1 As Double = 0
            Dim tlqty2 As Double = 0
            Dim tlqty3 As Double = 0
            Dim tlqty4 As Double = 0
            Dim tlqty5 As Double = 0
            Dim tlqty6 As Double = 0
            Dim tlqty7 As Double = 0
            Dim tlqty8 As Double = 0
            Dim tlqty9 As Double = 0
            Dim tlqty10 As Double = 0
            Dim tlqty11 As Double = 0
            Dim tlqty12 As Double = 0
            Dim tlqty13 As Double = 0
            Dim tlqty14 As Double = 0
            Dim tlqty15 As Double = 0
            Dim tlqty16 As Double = 0

            Dim mlist As ADODB.Recordset = New ADODB.Recordset
            ' mlist holds the combined union result; each of its rows becomes one list line.
            mlist = query_exec.RunSqlQueryReturn(Str, 1)
            Rcount = 1

            Do While mlist.EOF = False
                ' Checked on every row: if AppGlobals.reportAbort is set, control jumps to End1
                ' and the rows already added stay. Because End1 itself sets reportAbort to True,
                ' the caller must clear it before the next call, or this loop exits on its first
                ' row.
                If AppGlobals.reportAbort Then GoTo End1
                ' Progress comes from the 1-based counter over RecordCount. With 4 rows, the bar
                ' reads 25, 50, 75 and 100.
                PrgressBar.Value = (Rcount / mlist.RecordCount) * 100
                Rcount = Rcount + 1
                ' Clearing the slots keeps values from the previous row out of cells this row
                ' leaves unwritten, such as blank ordered or adjusted cells.
                StrArr(0) = ""
                StrArr(1) = ""
                StrArr(2) = ""
                StrArr(3) = ""
                StrArr(4) = ""
                StrArr(5) = ""
                StrArr(6) = ""
                StrArr(7) = ""
                StrArr(8) = ""
                StrArr(9) = ""
                StrArr(10) = ""
                StrArr(11) = ""
                StrArr(12) = ""
                StrArr(13) = ""
                StrArr(14) = ""
                StrArr(15) = ""
                StrArr(16) = ""
                StrArr(17) = ""
                StrArr(18) = ""
                StrArr(19) = ""
                StrArr(20) = ""
                StrArr(21) = ""
                StrArr(22) = ""
                StrArr(23) = ""
                StrArr(24) = ""
                StrArr(25) = ""
                StrArr(26) = ""
                StrArr(27) = ""
                StrArr(28) = ""
                StrArr(29) = ""
                StrArr(30) = ""
                StrArr(31) = ""
                StrArr(32) = ""
                StrArr(33) = ""
                StrArr(34) = ""
                StrArr(35) = ""
                StrArr(36) = ""
                StrArr(37) = ""


                ' inc restarts at 0 for each row. Both branches then write cells strictly left to
                ' right in column order.
                inc = 0
                ' Method 1 rows carry the challan's ordered quantities. Every other row, which
                ' here means the method 2 half, carries adjustments and drives the running pending
                ' balance.
                If mlist.Fields("method").Value = 1 Then
                    StrArr(inc) = mlist.Fields("refno").Value
                    inc = inc + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        StrArr(inc) = ConvertToAltDate(CDate(mlist.Fields("dated").Value))
                    Else
                        StrArr(inc) = Format((mlist.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    inc = inc + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        StrArr(inc) = ConvertToAltDate(CDate(mlist.Fields("duedate").Value))
                    Else
                        StrArr(inc) = Format((mlist.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    inc = inc + 1
                    ' A negative vchcode shows refno in the voucher number column; otherwise the
                    ' voucher's own vchno is shown, trimmed.
                    If mlist.Fields("vchcode").Value < 0 Then
                        StrArr(inc) = Trim(mlist.Fields("refno").Value)
                        inc = inc + 1
                    Else

                        StrArr(inc) = Trim(mlist.Fields("vchno").Value)
                        inc = inc + 1
                    End If

                    ' The Type cell shows the short name for the numeric vchtype, supplied by
                    ' master_svc.
                    StrArr(inc) = master_svc.Vchtype2ShortName(CLng(mlist.Fields("vchtype").Value))
                    inc = inc + 1

                    StrArr(inc) = mlist.Fields("pname").Value
                    inc = inc + 1
                    ' Parameter cells follow the same numberofparameter rule as the headers and
                    ' read this row's para1 to para5 in order.
                    If itm.Fields("numberofparameter").Value = 1 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 2 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 3 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para3").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 4 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para3").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para4").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 5 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para3").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para4").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para5").Value
                        inc = inc + 1
                    End If


                    ' "ALL" writes the main, alternate and sub blocks in the same order as their
                    ' columns. Each ordered quantity is also added to the footer slot of its own
                    ' column.
                    If ReportFilters(6) = "ALL" Then

                        StrArr(inc) = mlist.Fields("munit").Value
                        inc = inc + 1
                        ' A null sum leaves the ordered cell empty and adds nothing to the footer.
                        ' inc still advances, so later cells stay in their columns.
                        If IsDBNull(mlist.Fields("mqty1").Value) Then
                            StrArr(inc) = ""

                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("mqty1").Value, 2)
                            ' An empty footer slot is set to 0 before adding, because CDbl on an
                            ' empty string throws. The total is stored back as text rounded to 2
                            ' decimals, so "12.50" plus 7.25 gives "19.75".
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("mqty1").Value), 2)
                            inc = inc + 1
                        End If


                        ' The adjusted and pending cells stay blank on method 1 rows. Only
                        ' adjustment rows fill them.
                        StrArr(inc) = ""
                        inc = inc + 1
                        StrArr(inc) = ""
                        inc = inc + 1

                        If ReportFilters(7) = "Y" Then

                            If IsDBNull(mlist.Fields("mqty1").Value) Then
                                StrArr(inc) = ""
                                inc = inc + 1
                            Else
                                ' Price is the summed amount divided by this unit's summed
                                ' quantity, so amt 500 over mqty1 20 gives 25.00. The Amount cell
                                ' shows amt and adds it to its own footer slot.
                                StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value) / (mlist.Fields("mqty1").Value), 2)
                                inc = inc + 1
                            End If

                            StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("amt").Value), 2)
                            inc = inc + 1

                        End If


                        ' Alternate and sub unit names fall back to an empty cell when the item's
                        ' lookup returns null.
                        StrArr(inc) = If(IsDBNull(mlist.Fields("aunit").Value), "", mlist.Fields("aunit").Value)
                        inc = inc + 1
                        If IsDBNull(mlist.Fields("aqty1").Value) Then
                            StrArr(inc) = ""
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("aqty1").Value), 2)
                            inc = inc + 1
                        End If


                        StrArr(inc) = ""
                        inc = inc + 1

                        StrArr(inc) = ""
                        inc = inc + 1


                        If ReportFilters(7) = "Y" Then

                            If IsDBNull(mlist.Fields("aqty1").Value) Then
                                StrArr(inc) = ""
                                inc = inc + 1
                            Else
                                ' The alternate block divides the same amt by its own quantity, so
                                ' the three prices can differ while all three Amount cells repeat
                                ' amt.
                                StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value) / (mlist.Fields("aqty1").Value), 2)
                                inc = inc + 1
                            End If

                            StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("amt").Value), 2)
                            inc = inc + 1

                        End If

                        StrArr(inc) = If(IsDBNull(mlist.Fields("sunit").Value), "", mlist.Fields("sunit").Value)
                        inc = inc + 1
                        If IsDBNull(mlist.Fields("sqty1").Value) Then
                            StrArr(inc) = ""
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("sqty1").Value), 2)
                            inc = inc + 1
                        End If


                        StrArr(inc) = ""
                        inc = inc + 1
                        StrArr(inc) = ""
                        inc = inc + 1
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(mlist.Fields("sqty1").Value) Then
                                StrArr(inc) = ""
                                inc = inc + 1
                            Else
                                StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value) / (mlist.Fields("sqty1").Value), 2)
                                inc = inc + 1
                            End If

                            StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("amt").Value), 2)
                            inc = inc + 1

                        End If

                    Else
                        ' Single-unit mode reads the unit, qty1 and amt aliases and writes one
                        ' block in the same order as the Units, Ord., Adj. and Pending columns.
                        StrArr(inc) = mlist.Fields("unit").Value

                        inc = inc + 1

                        If IsDBNull(mlist.Fields("qty1").Value) Then
                            StrArr(inc) = ""
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("qty1").Value), 2)
                            inc = inc + 1
                        End If


                        StrArr(inc) = ""
                        inc = inc + 1

                        StrArr(inc) = ""
                        inc = inc + 1

                        If ReportFilters(7) = "Y" Then

                            If IsDBNull(mlist.Fields("qty1").Value) Then
                                StrArr(inc) = ""
                                inc = inc + 1
                            Else
                                StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value) / (mlist.Fields("qty1").Value), 2)
                                inc = inc + 1
                            End If

                            StrArr(inc) = FormatDecimal((mlist.Fields("amt").Value), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("amt").Value), 2)
                            inc = inc + 1

                        End If

                    End If
                    ' The list item is built from the whole 41-slot array. Its Tag packs vchcode,
                    ' series and vchtype, each followed by a semicolon, for code that reads the
                    ' selected row.
                    Dim item1 As ListViewItem = New ListViewItem(StrArr)
                    item1.Tag = mlist.Fields("vchcode").Value & ";" & mlist.Fields("series").Value & ";" & mlist.Fields("vchtype").Value & ";"
                    MastList.Items.Add(item1)
                Else
                    ' Adjustment rows fill the same six fixed cells and parameter cells exactly as
                    ' method 1 rows do.
                    StrArr(inc) = mlist.Fields("refno").Value
                    inc = inc + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        StrArr(inc) = ConvertToAltDate(CDate(mlist.Fields("dated").Value))
                    Else
                        StrArr(inc) = Format((mlist.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    inc = inc + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        StrArr(inc) = ConvertToAltDate(CDate(mlist.Fields("duedate").Value))
                    Else
                        StrArr(inc) = Format((mlist.Fields("duedate").Value), "dd-MM-yyyy")
                    End If
                    inc = inc + 1
                    If mlist.Fields("vchcode").Value < 0 Then
                        StrArr(inc) = Trim(mlist.Fields("refno").Value)
                        inc = inc + 1
                    Else

                        StrArr(inc) = Trim(mlist.Fields("vchno").Value)
                        inc = inc + 1
                    End If

                    StrArr(inc) = master_svc.Vchtype2ShortName(CLng(mlist.Fields("vchtype").Value))
                    inc = inc + 1

                    StrArr(inc) = mlist.Fields("pname").Value
                    inc = inc + 1
                    If itm.Fields("numberofparameter").Value = 1 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 2 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 3 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para3").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 4 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para3").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para4").Value
                        inc = inc + 1
                    ElseIf itm.Fields("numberofparameter").Value = 5 Then
                        StrArr(inc) = mlist.Fields("para1").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para2").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para3").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para4").Value
                        inc = inc + 1
                        StrArr(inc) = mlist.Fields("para5").Value
                        inc = inc + 1
                    End If

                    If ReportFilters(6) = "ALL" Then

                        StrArr(inc) = mlist.Fields("munit").Value
                        inc = inc + 1
                        ' The ordered cell is blank on adjustment rows.
                        StrArr(inc) = ""
                        inc = inc + 1
                        ' The adjusted cell and its footer total always use the absolute value, so
                        ' -60 and 60 both show 60.00 and add 60.
                        If mlist.Fields("mqty1").Value < 0 Then
                            StrArr(inc) = FormatDecimal(mlist.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl((mlist.Fields("mqty1").Value) * -1), 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("mqty1").Value), 2)
                            inc = inc + 1
                        End If
                        ' A null refcode total counts as 0 when seeding the balance.
                        If IsDBNull(mlist.Fields("tlmqty1").Value) Then
                            tlqty8 = 0
                        Else
                            tlqty8 = mlist.Fields("tlmqty1").Value
                        End If
                        ' The first adjustment row seeds the balance with the refcode total plus
                        ' this row's mqty1; later rows only add mqty1. Since mqty1 is -tlmqty1 on
                        ' each row, a total of 60 gives 60 + (-60) = 0 on the first row, then 0 +
                        ' (-60) = -60 on the second, shown as 60.00.
                        If tlqty7 = 0 Then
                            tlqty6 = tlqty8 + mlist.Fields("mqty1").Value
                            tlqty7 = 1
                        Else
                            tlqty9 = tlqty6 + mlist.Fields("mqty1").Value
                            tlqty6 = tlqty9
                        End If
                        ' The pending cell shows the balance as an absolute value and, unlike the
                        ' ordered and adjusted cells, adds nothing to any footer slot.
                        If tlqty6 < 0 Then
                            StrArr(inc) = FormatDecimal(tlqty6 * -1, 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(tlqty6, 2)
                            inc = inc + 1
                        End If

                        ' The unit price on adjustment rows is tlamt over tlmqty1, and the amount
                        ' is that price times mqty1 negated. For example, tlamt 1200, tlmqty1 60
                        ' and mqty1 -60 give price 20.00 and amount 20 × 60 = 1200.00, which is
                        ' added to the footer.
                        If ReportFilters(7) = "Y" Then
                            StrArr(inc) = FormatDecimal((mlist.Fields("tlamt").Value) / (mlist.Fields("tlmqty1").Value), 2)
                            inc = inc + 1
                            StrArr(inc) = FormatDecimal(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlmqty1").Value)) * (mlist.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlmqty1").Value)) * (mlist.Fields("mqty1").Value * -1)), 2)
                            inc = inc + 1

                        End If

                        ' The alternate block follows the main block's pattern, using aqty1,
                        ' tlaqty1 and tlamt, with flag tlqty13 and balance tlqty12.
                        StrArr(inc) = If(IsDBNull(mlist.Fields("aunit").Value), "", mlist.Fields("aunit").Value)
                        inc = inc + 1


                        StrArr(inc) = ""
                        inc = inc + 1
                        If mlist.Fields("aqty1").Value < 0 Then
                            StrArr(inc) = FormatDecimal(mlist.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl((mlist.Fields("aqty1").Value) * -1), 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("aqty1").Value), 2)
                            inc = inc + 1
                        End If
                        If IsDBNull(mlist.Fields("tlaqty1").Value) Then
                            tlqty14 = 0
                        Else
                            tlqty14 = mlist.Fields("tlaqty1").Value
                        End If
                        If tlqty13 = 0 Then
                            tlqty12 = tlqty14 + mlist.Fields("aqty1").Value
                            tlqty13 = 1
                        Else
                            tlqty15 = tlqty12 + mlist.Fields("aqty1").Value
                            tlqty12 = tlqty15
                        End If
                        If tlqty12 < 0 Then
                            StrArr(inc) = FormatDecimal(tlqty12 * -1, 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(tlqty12, 2)
                            inc = inc + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            StrArr(inc) = FormatDecimal((mlist.Fields("tlamt").Value) / (mlist.Fields("tlaqty1").Value), 2)
                            inc = inc + 1
                            StrArr(inc) = FormatDecimal(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlaqty1").Value)) * (mlist.Fields("aqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlaqty1").Value)) * (mlist.Fields("aqty1").Value * -1)), 2)

                            inc = inc + 1

                        End If

                        ' The sub block follows the same pattern, using sqty1, tlsqty1 and tlamt,
                        ' with flag tlqty10 and balance tlqty11.
                        StrArr(inc) = If(IsDBNull(mlist.Fields("sunit").Value), "", mlist.Fields("sunit").Value)
                        inc = inc + 1

                        StrArr(inc) = ""
                        inc = inc + 1
                        If mlist.Fields("sqty1").Value < 0 Then
                            StrArr(inc) = FormatDecimal(mlist.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("sqty1").Value * -1), 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("sqty1").Value), 2)
                            inc = inc + 1
                        End If
                        If IsDBNull(mlist.Fields("tlsqty1").Value) Then
                            tlqty16 = 0
                        Else
                            tlqty16 = mlist.Fields("tlsqty1").Value
                        End If
                        If tlqty10 = 0 Then
                            tlqty11 = tlqty16 + mlist.Fields("sqty1").Value
                            tlqty10 = 1
                        Else
                            tlqty5 = tlqty11 + mlist.Fields("sqty1").Value
                            tlqty11 = tlqty5
                        End If
                        If tlqty11 < 0 Then
                            StrArr(inc) = FormatDecimal(tlqty11 * -1, 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(tlqty11, 2)
                            inc = inc + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            StrArr(inc) = FormatDecimal((mlist.Fields("tlamt").Value) / (mlist.Fields("tlsqty1").Value), 2)
                            inc = inc + 1
                            StrArr(inc) = FormatDecimal(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlsqty1").Value)) * (mlist.Fields("sqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlsqty1").Value)) * (mlist.Fields("sqty1").Value * -1)), 2)
                            inc = inc + 1

                        End If

                    Else

                        ' Single-unit adjustment rows read the unit, qty1 and tlqty1 aliases, with
                        ' flag tlqty1 and balance tlqty3. The cells follow the same blank-ordered,
                        ' absolute-adjusted and absolute-pending order.
                        StrArr(inc) = mlist.Fields("unit").Value
                        inc = inc + 1
                        StrArr(inc) = ""
                        inc = inc + 1
                        If mlist.Fields("qty1").Value < 0 Then
                            StrArr(inc) = FormatDecimal(mlist.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl((mlist.Fields("qty1").Value) * -1), 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(mlist.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(mlist.Fields("qty1").Value), 2)
                            inc = inc + 1
                        End If
                        If IsDBNull(mlist.Fields("tlqty1").Value) Then
                            tlqty2 = 0
                        Else
                            tlqty2 = mlist.Fields("tlqty1").Value
                        End If
                        If tlqty1 = 0 Then
                            tlqty3 = tlqty2 + mlist.Fields("qty1").Value
                            tlqty1 = 1
                        Else
                            tlqty4 = tlqty3 + mlist.Fields("qty1").Value
                            tlqty3 = tlqty4
                        End If
                        If tlqty3 < 0 Then
                            StrArr(inc) = FormatDecimal(tlqty3 * -1, 2)
                            inc = inc + 1
                        Else
                            StrArr(inc) = FormatDecimal(tlqty3, 2)
                            inc = inc + 1
                        End If


                        ' Price and amount come from tlamt over tlqty1, times qty1 negated,
                        ' exactly as in the main block of "ALL" mode.
                        If ReportFilters(7) = "Y" Then
                            StrArr(inc) = FormatDecimal((mlist.Fields("tlamt").Value) / (mlist.Fields("tlqty1").Value), 2)
                            inc = inc + 1
                            StrArr(inc) = FormatDecimal(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlqty1").Value)) * (mlist.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(inc))) = 0 Then Throw_Total_Footer(inc) = 0
                            Throw_Total_Footer(inc) = FormatDecimal(CDbl(Throw_Total_Footer(inc)) + CDbl(((mlist.Fields("tlamt").Value) / (mlist.Fields("tlqty1").Value)) * (mlist.Fields("qty1").Value * -1)), 2)
                            inc = inc + 1

                        End If

                    End If
                    ' Adjustment rows get the same Tag format as method 1 rows, so both kinds of
                    ' row are read the same way.
                    Dim item As ListViewItem = New ListViewItem(StrArr)
                    item.Tag = mlist.Fields("vchcode").Value & ";" & mlist.Fields("series").Value & ";" & mlist.Fields("vchtype").Value & ";"
                    MastList.Items.Add(item)
                End If
                ' Advancing the cursor is what ends the inner loop at EOF; without it, the same
                ' row would be listed forever.
                mlist.MoveNext()
            Loop

            ' Moves to the next parameter config row once every data row of this pass is listed.
            itm.MoveNext()
        Loop
' End1 is reached on normal completion, on the early refresh exit and on an abort. Each path sets
' Details view, grid lines and full-row selection, sets both global flags to True and hides the
' progress bar. DoEvents then lets the form repaint before returning.
End1:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
