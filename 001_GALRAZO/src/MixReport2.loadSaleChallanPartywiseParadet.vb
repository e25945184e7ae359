' Fills a ListView with the issue and return lines of one sale challan reference. Each line shows
' its item parameters, its quantities in one unit or in all three, and optionally a price and
' amount. A first query reads the parameter configuration of the item's parent group, and that
' configuration fixes the columns. A second query unions issue rows (method 1) and return rows
' (method 2) of vchitemref in date order. Every cell is written at a running column index, so
' header columns, row cells and Throw_Total_Footer totals must stay in the same order. Return rows
' carry a pending balance that starts from the reference's issued total. Option Strict Off lets
' the untyped recordset values flow straight into strings, doubles and comparisons.
Option Strict Off
Option Explicit On

Partial Public Class MixReport2
    ''' <summary>
    ''' Fills MastList and the header labels from ReportFilters, whose entries are read by position:
    ''' 0 is the party name, 2 the name resolved for the parameter lookup, 3 and 4 the date range, 5
    ''' "Due" for due-date filtering, 6 the unit mode, 7 "Y" for the price and amount columns, 8 the
    ''' reference code, and 10 and 11 the MC and bin names. ReportReload is ByRef, so the caller
    ''' sees it set True after a run. Throw_Total_Footer receives the column totals, indexed by
    ''' column.
    ''' </summary>
    Sub loadSaleChallanPartywiseParadet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowIndex As Integer
        Dim partycode_2_Parent As MasterConfig.udtMasterItemGrp
        Dim parameter_where As String
        Dim NParameter As ADODB.Recordset

        ' When Refresh Report is ticked and a run has already happened (ReportReload True),
        ' nothing is rebuilt. The method sets the global flags, hides the progress bar and jumps
        ' to ReportEnd, so the list keeps its current rows and only the view settings are applied
        ' again. Clearing ReportReload so that a rebuild can happen is up to the caller.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before the jump.
            System.Windows.Forms.Application.DoEvents()
            GoTo ReportEnd
        End If
        ' This is set before any work, so any later call with Refresh Report ticked leaves through
        ' the branch above until the caller resets the flag.
        ReportReload = True

        LableHading.Text = "Pending Sale Challan Party Wise Details with Parameters"
        ' Both items and columns are cleared because the column set depends on the parameter count
        ' and the unit mode, and these can differ from one run to the next.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The footer sums below add onto whatever Throw_Total_Footer holds and only seed blank
        ' entries with 0. That is why the array and the labels pass through ResetHeaderTotal
        ' before any row is read.
        Call ResetHeaderTotal(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Call ResetHeaderTotal(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The name in ReportFilters(2) is turned into a code with master type 6, then into its
        ' parent group code, and that group is loaded. Only its ParameterConfigType is read here,
        ' to choose between the two parameter queries below.
        partycode_2_Parent = Master1.LoadItemGrpMaster(ms.MasterCode2ParGrpCode(ms.MasterName2Code(ReportFilters(2), 6, 0)))

        'To find Number of Parameter and parameter value (Code and Name)
        If partycode_2_Parent.ParameterConfigType = 0 Then
            ' Type 0 asks for the parameterconfig row whose itemgrpcode is -1. If no such row
            ' exists, the loop below never runs, and the report ends with no columns and no rows.
            parameter_where = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            ' Here the group code comes from master1.parentgrp of the same resolved code, through
            ' a subquery, and not from the group loaded above.
            parameter_where = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & ms.MasterName2Code(ReportFilters(2), 6, 0) & ")"
        End If
        NParameter = New ADODB.Recordset
        NParameter = QueryExecutor.RunSqlQueryReturn(parameter_where, 1)

        ' The whole report is built once for each parameterconfig row returned. The current row's
        ' numberofparameter and p1 to p5 stay in place until the MoveNext at the end of this loop,
        ' because the row code reads numberofparameter again for every data row.
        Do While NParameter.EOF = False
            ' These six fixed columns take cell indexes 0 to 5 in every row written below.
            MastList.Columns.Add("Ref. No.", 80, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, Windows.Forms.HorizontalAlignment.Left)
            ' A numberofparameter from 1 to 5 adds that many P columns, captioned with p1 to p5.
            ' Any other value adds none, and the row code below then writes no parameter cells
            ' either, so headings and cells stay in step.
            If NParameter.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & NParameter.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
            ElseIf NParameter.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & NParameter.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & NParameter.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
            ElseIf NParameter.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & NParameter.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & NParameter.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & NParameter.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
            ElseIf NParameter.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & NParameter.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & NParameter.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & NParameter.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & NParameter.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
            ElseIf NParameter.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & NParameter.Fields("p1").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & NParameter.Fields("p2").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & NParameter.Fields("p3").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & NParameter.Fields("p4").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & NParameter.Fields("p5").Value & ")", 100, Windows.Forms.HorizontalAlignment.Left)
            End If
            'For Item Unit
            If ReportFilters(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Units", 70, Windows.Forms.HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
            End If

            ' The header dates are the filter range. When the company's date type equals
            ' AltDateType they go through fd; otherwise they go through CDate and the dd-MM-yyyy
            ' format.
            If AppGlobals.Comp_CompanyDateType = AltDateType Then
                Lbl_Header2.Text = "From : " & fd(ReportFilters(3)) & " To : " & fd(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            ' ReportData holds the cells of one row, at indexes 0 to 40. That is more than the
            ' widest layout needs: ALL with five parameters and prices uses 29 columns.
            Dim ReportData(40) As String
            Dim OLD_VCH_CODE As Long
            Dim OLD_CHALLAN_NO As String
            Dim Nval As Integer
            ' These variables and their Main_, Alt_ and Sub_ twins keep the running pending
            ' balance of return rows. The *_Item_challan_wise variables take the reference's
            ' issued total from the current row. The *_Item_Challan_Started variables mark that
            ' the balance has been seeded. The *_Total_Item_Challan variables hold the balance
            ' shown in the Pending column.
            Dim Total_Item_Challan As Double
            Dim Item_Challan_Started As Double
            Dim Tot_Item_Challan_Wise As Double
            Dim Item_challan_wise As Double
            Dim Main_Total_Item_Challan As Double
            Dim Main_Item_Challan_Started As Double
            Dim Main_Tot_Item_Challan_Wise As Double
            Dim Main_Item_challan_wise As Double
            Dim Alt_Total_Item_Challan As Double
            Dim Alt_Item_Challan_Started As Double
            Dim Alt_Tot_Item_Challan_Wise As Double
            Dim Alt_Item_challan_wise As Double
            Dim Sub_Total_Item_Challan As Double
            Dim Sub_Item_Challan_Started As Double
            Dim Sub_Tot_Item_Challan_Wise As Double
            Dim Sub_Item_challan_wise As Double
            Dim ComponentItem_where As String
            Dim NComponentItem As ADODB.Recordset
            Dim Rec_LItem As System.Windows.Forms.ListViewItem

            OLD_VCH_CODE = -1
            OLD_CHALLAN_NO = ""

            ' The issue half selects every grouping column, plus the voucher series from tran1 and
            ' the item and party names from master1. Each of these comes from a correlated
            ' subquery on the row's vchcode, itemcode or partycode.
            ComponentItem_where = "select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,"
            ComponentItem_where = ComponentItem_where + "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' In the issue half the tl and p columns are constant 0, so both halves of the UNION
            ' ALL have the same columns in the same order; the row code reads the tl columns only
            ' on return rows. Only ALL, Main, Alternate and Sub add quantity and unit columns. The
            ' row code reads the munit and mqty1 style names for ALL and unit and qty1 for every
            ' other value, so ReportFilters(6) must be one of these four for the fields it reads
            ' to exist.
            If ReportFilters(6) = "ALL" Then
                ' Each quantity and amount sums the vchitemref rows merged into this line by the
                ' group by below, so the value is the row's own quantity.
                ComponentItem_where = ComponentItem_where + " sum(Mainqty) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the name of the master whose code is held in the item master's
                ' v1 column. The v4 column gives the alternate unit and the v8 column the sub unit
                ' in the queries below.
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                                             " and m.mastertype=6))as munit, "
                ComponentItem_where = ComponentItem_where + " sum(AltQty) as aqty1,0 as tlaqty1,0 as paqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                                             " and m.mastertype=6))as aunit, "
                ComponentItem_where = ComponentItem_where + " sum(SubQty) as sqty1,0 as tlsqty1,0 as psqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                                             " and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ComponentItem_where = ComponentItem_where + " sum(Mainqty) as qty1,0 as tlqty1,0 as pqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                                            " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                ComponentItem_where = ComponentItem_where + " sum(AltQty) as qty1,0 as tlqty1,0 as pqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                                           " and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                ComponentItem_where = ComponentItem_where + " sum(SubQty) as qty1,0 as tlqty1,0 as pqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                                            " and m.mastertype=6))as unit, "
            End If
            ' For issue rows, amt is the summed amount of the grouped rows. It is the base for the
            ' price and for the Amount footer.
            ComponentItem_where = ComponentItem_where + " sum(amount) as amt,0 as tlamt"
            ' "Due" filters on duedate and any other value filters on dated. Both bounds are
            ' inclusive, so rows that fall exactly on the from date or the to date appear.
            If ReportFilters(5) = "Due" Then
                ComponentItem_where = ComponentItem_where + "  from vchitemref where " & _
                                  " method=1   "
                ComponentItem_where = ComponentItem_where + " and duedate>=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & FormatedDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                ComponentItem_where = ComponentItem_where + "  from vchitemref where method=1  "
                ComponentItem_where = ComponentItem_where + " and dated>=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & FormatedDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Val turns a blank or non-numeric filter into 0, which then matches rows whose
            ' refcode is 0. The whole result is limited to one reference, which is why one running
            ' balance per unit serves all the return rows below.
            ComponentItem_where = ComponentItem_where + " and refcode =" & Val(ReportFilters(8)) & "  "
            ' Rows that are identical in all of these columns are merged, with their quantities
            ' and amount summed. Rows that differ in any of them, such as srno, stay separate.
            ComponentItem_where = ComponentItem_where + " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype  "
            ' UNION ALL keeps every row of both halves, identical ones included. The ORDER BY at
            ' the end sorts the combined set, so issue and return rows interleave by date and
            ' voucher.
            ComponentItem_where = ComponentItem_where + " union all "
            'Return method query
            ComponentItem_where = ComponentItem_where + " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype,"
            ComponentItem_where = ComponentItem_where + "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
            ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "ALL" Then
                ' In the return half, mqty1 is the row's own quantity, stored negative, tlmqty1 the
                ' total of the reference's issue rows, and pmqty1 the reference total positive. The
                ' row code uses mqty1 as the adjusted quantity and tlmqty1 to seed the balance.
                ComponentItem_where = ComponentItem_where + " sum(Mainqty) as mqty1,"
                ' This subquery is correlated on refcode and has no date condition. So tlmqty1
                ' counts every issue row of the reference, including rows outside the report's
                ' date range, and it has the same value on every return row.
                ComponentItem_where = ComponentItem_where + " (select sum(Mainqty) from vchitemref as ip where  " & _
                                                               " ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                               " ) as tlmqty1,"
                ' Summing over all methods nets the reference's issues against its returns.
                ComponentItem_where = ComponentItem_where + " (select sum(Mainqty) from vchitemref as ip where  " & _
                                                                " ip.refcode= vchitemref.refcode  " & _
                                                                " ) as pmqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                                           " and m.mastertype=6))as munit, "
                ComponentItem_where = ComponentItem_where + " sum(AltQty) as aqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(AltQty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                                " ) as tlaqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(AltQty) from vchitemref as ip where  " & _
                                                                  "    ip.refcode= vchitemref.refcode  " & _
                                                                  " ) as paqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                                           " and m.mastertype=6))as aunit, "
                ComponentItem_where = ComponentItem_where + " sum(SubQty) as sqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(SubQty) from vchitemref as ip where  " & _
                                                                 "    ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                                 ") as tlsqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(SubQty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode " & _
                                                                ") as psqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                                       " and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes fill qty1, tlqty1 and pqty1 with the same meaning that
                ' mqty1, tlmqty1 and pmqty1 have in ALL mode.
                ComponentItem_where = ComponentItem_where + " sum(Mainqty) as qty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(Mainqty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                                ") as tlqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(Mainqty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode " & _
                                                                ") as pqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode " & _
                                                           " and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                ComponentItem_where = ComponentItem_where + " sum(AltQty) as qty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(AltQty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                                ") as tlqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(AltQty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode " & _
                                                                ") as pqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode " & _
                                                           " and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                ComponentItem_where = ComponentItem_where + " sum(SubQty) as qty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(SubQty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                                ") as tlqty1,"
                ComponentItem_where = ComponentItem_where + " (select sum(SubQty) from vchitemref as ip where  " & _
                                                                "    ip.refcode= vchitemref.refcode " & _
                                                                ") as pqty1,"
                ComponentItem_where = ComponentItem_where + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode " & _
                                                           " and m.mastertype=6))as unit, "
            End If
            ' The return amt is the reference amount negated and tlamt the amount of the
            ' reference's issue rows, matching the quantity columns.
            ComponentItem_where = ComponentItem_where + " (select sum(amount)*-1 from vchitemref as ip where  " & _
                                                           " ip.refcode= vchitemref.refcode " & _
                                                           ") as amt,"
            ' This subquery also has no date condition. The price derived on return rows is
            ' therefore the whole issued amount of the reference over its whole issued quantity.
            ComponentItem_where = ComponentItem_where + " (select sum(amount) from vchitemref as ip where  " & _
                                                           "    ip.refcode= vchitemref.refcode and ip.method=1 " & _
                                                           ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' Return rows are method 2 and use the same date rule as the issue half.
                ComponentItem_where = ComponentItem_where + "  from vchitemref where " & _
                                  "method=2    "
                ComponentItem_where = ComponentItem_where + " and duedate>=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & FormatedDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                ComponentItem_where = ComponentItem_where + "  from vchitemref where method=2   "
                ComponentItem_where = ComponentItem_where + " and dated>=" & FormatedDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & FormatedDate(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ComponentItem_where = ComponentItem_where + " and refcode =" & Val(ReportFilters(8)) & ""
            ' Sorting by dated, then vchcode, itemsrno and srno, fixes the order in which return
            ' rows reduce the running balance. Changing this order changes the Pending values
            ' shown.
            ComponentItem_where = ComponentItem_where + " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,para1,para2,para3,para4,para5,vchcode,vchno,vchtype order by dated,vchcode,itemsrno,srno,refcode"

            ' The balances and seeding flags start at zero again for each parameterconfig pass.
            Total_Item_Challan = 0
            Item_Challan_Started = 0
            Tot_Item_Challan_Wise = 0
            Item_challan_wise = 0
            Main_Total_Item_Challan = 0
            Main_Item_Challan_Started = 0
            Main_Tot_Item_Challan_Wise = 0
            Main_Item_challan_wise = 0
            Alt_Total_Item_Challan = 0
            Alt_Item_Challan_Started = 0
            Alt_Tot_Item_Challan_Wise = 0
            Alt_Item_challan_wise = 0
            Sub_Total_Item_Challan = 0
            Sub_Item_Challan_Started = 0
            Sub_Tot_Item_Challan_Wise = 0
            Sub_Item_challan_wise = 0
            NComponentItem = New ADODB.Recordset
            ' The data query runs once per parameter pass, and its rows drive the inner loop.
            NComponentItem = QueryExecutor.RunSqlQueryReturn(ComponentItem_where, 1)
            ReportRowIndex = 1
            ' Each data row becomes one ListView line. The test on method decides whether it is
            ' laid out as an issue or as a return.
            Do While NComponentItem.EOF = False
                ' reportAbort is checked before each row. Neither exit of this method clears it,
                ' and both leave it True, so the caller must set it False before a run or the
                ' first row jumps straight to ReportEnd.
                If AppGlobals.reportAbort Then GoTo ReportEnd
                ' Progress is the share of rows reached so far. With 4 rows the bar reads 25, 50,
                ' 75 and then 100, because the index is raised only after it is used.
                PrgressBar.Value = (ReportRowIndex / NComponentItem.RecordCount) * 100
                ReportRowIndex += 1
                ' The array is reused for every row. Clearing it keeps any cell a row leaves
                ' unwritten, such as a skipped Amount on a return row, from showing the previous
                ' row's value.
                ReportData(0) = ""
                ReportData(1) = ""
                ReportData(2) = ""
                ReportData(3) = ""
                ReportData(4) = ""
                ReportData(5) = ""
                ReportData(6) = ""
                ReportData(7) = ""
                ReportData(8) = ""
                ReportData(9) = ""
                ReportData(10) = ""
                ReportData(11) = ""
                ReportData(12) = ""
                ReportData(13) = ""
                ReportData(14) = ""
                ReportData(15) = ""
                ReportData(16) = ""
                ReportData(17) = ""
                ReportData(18) = ""
                ReportData(19) = ""
                ReportData(20) = ""
                ReportData(21) = ""
                ReportData(22) = ""
                ReportData(23) = ""
                ReportData(24) = ""
                ReportData(25) = ""
                ReportData(26) = ""
                ReportData(27) = ""
                ReportData(28) = ""
                ReportData(29) = ""
                ReportData(30) = ""
                ReportData(31) = ""
                ReportData(32) = ""
                ReportData(33) = ""
                ReportData(34) = ""
                ReportData(35) = ""
                ReportData(36) = ""
                ReportData(37) = ""

                ' Nval is the column index of the next cell, and every write is followed by an
                ' increment. The issue and return branches must each write exactly one cell per
                ' column built above, in the same order, or later cells and footer totals land
                ' under the wrong headings.
                Nval = 0

                ' Method 1 marks issue rows. Every other row from the query is a return row, since
                ' the query selects only methods 1 and 2.
                If NComponentItem.Fields("method").Value = 1 Then

                    ReportData(Nval) = NComponentItem.Fields("refno").Value
                    Nval = Nval + 1
                    ' The dates follow the same rule as the header: fd for AltDateType, dd-MM-yyyy
                    ' otherwise.
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        ReportData(Nval) = fd(NComponentItem.Fields("dated").Value)
                    Else
                        ReportData(Nval) = Format(NComponentItem.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Nval = Nval + 1

                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        ReportData(Nval) = fd(NComponentItem.Fields("duedate").Value)
                    Else
                        ReportData(Nval) = Format(NComponentItem.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    Nval = Nval + 1
                    ' When vchcode is negative, the Vch. No. column shows the reference number
                    ' instead of vchno.
                    If NComponentItem.Fields("vchcode").Value < 0 Then
                        ReportData(Nval) = Trim(NComponentItem.Fields("refno").Value)
                        Nval = Nval + 1
                    Else
                        ReportData(Nval) = Trim(NComponentItem.Fields("vchno").Value)
                        Nval = Nval + 1
                    End If

                    ReportData(Nval) = ms.Vchtype2ShortName(NComponentItem.Fields("vchtype").Value)
                    Nval = Nval + 1
                    ReportData(Nval) = NComponentItem.Fields("Iname").Value
                    Nval = Nval + 1

                    ' The parameter cells follow the same numberofparameter test as the header, so
                    ' their count matches the P columns.
                    If NParameter.Fields("numberofparameter").Value = 1 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 2 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 3 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para3").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 4 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para3").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para4").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 5 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para3").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para4").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para5").Value
                        Nval = Nval + 1
                    End If

                    ' On issue rows, each unit group fills Unit and Ord. Qty and leaves Adj. and
                    ' Pending blank. Price and Amount follow when prices are shown.
                    If ReportFilters(6) = "ALL" Then
                        ReportData(Nval) = NComponentItem.Fields("munit").Value
                        Nval = Nval + 1

                        ReportData(Nval) = FormatAmount(NComponentItem.Fields("mqty1").Value, 2)

                        ' Footer entries are kept as formatted strings. A blank entry is set to 0
                        ' first so that CDbl can read it; then the row's quantity is added and the
                        ' sum is formatted again. The Ord. Qty totals therefore sum issue
                        ' quantities only, since return rows leave this column blank.
                        If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0

                        Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("mqty1").Value), 2)

                        Nval = Nval + 1
                        ' Adj. Qty and Pending Qty stay empty on issue rows, but Nval still
                        ' advances once for each.
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        If ReportFilters(7) = "Y" Then
                            ' On an issue row, the price is the row amount over the quantity
                            ' in this unit: 600 over 12 gives 50.00. In ALL mode the same amt is
                            ' divided by each unit's own quantity. The full amt is also added to
                            ' each unit group's Amount footer.
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value / NComponentItem.Fields("mqty1").Value, 2)
                            Nval = Nval + 1

                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("amt").Value), 2)
                            Nval = Nval + 1
                        End If

                        ' The alternate unit group follows the same pattern as the main group,
                        ' with its footers at its own column indexes.
                        ReportData(Nval) = NComponentItem.Fields("aunit").Value
                        Nval = Nval + 1

                        ReportData(Nval) = FormatAmount(NComponentItem.Fields("aqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0

                        Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("aqty1").Value), 2)

                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        If ReportFilters(7) = "Y" Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value / NComponentItem.Fields("aqty1").Value, 2)
                            Nval = Nval + 1

                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("amt").Value), 2)
                            Nval = Nval + 1
                        End If

                        ' The sub unit group follows the same pattern, using sqty1.
                        ReportData(Nval) = NComponentItem.Fields("sunit").Value
                        Nval = Nval + 1

                        ReportData(Nval) = FormatAmount(NComponentItem.Fields("sqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0

                        Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("sqty1").Value), 2)

                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        If ReportFilters(7) = "Y" Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value / NComponentItem.Fields("sqty1").Value, 2)
                            Nval = Nval + 1

                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("amt").Value), 2)
                            Nval = Nval + 1
                        End If
                    Else

                        ' The single-unit modes use the unit, qty1 and amt aliases that the query
                        ' chose from ReportFilters(6).
                        ReportData(Nval) = NComponentItem.Fields("unit").Value
                        Nval = Nval + 1

                        ReportData(Nval) = FormatAmount(NComponentItem.Fields("qty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0

                        Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("qty1").Value), 2)

                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        If ReportFilters(7) = "Y" Then
                            ' Example: amt 1000 over qty1 8 shows 125.00 in Price and 1000.00 in
                            ' Amount, and 1000 is added to the Amount footer.
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value / NComponentItem.Fields("qty1").Value, 2)
                            Nval = Nval + 1

                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("amt").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("amt").Value), 2)
                            Nval = Nval + 1
                        End If

                    End If
                    ' The item is built from all 41 entries of ReportData. Entries beyond the last
                    ' column have no column to show in.
                    Rec_LItem = New ListViewItem(ReportData)
                    ' The Tag joins vchcode, series and vchtype, each followed by a semicolon, so
                    ' splitting it on ';' gives the three values back plus an empty last part.
                    Rec_LItem.Tag = NComponentItem.Fields("vchcode").Value & ";" & NComponentItem.Fields("series").Value & ";" & NComponentItem.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Rec_LItem)

                Else
                    ' On return rows, Ord. Qty is left blank and Adj. Qty shows the returned
                    ' quantity. Pending shows the running balance, and Price and Amount come from
                    ' the reference's issue totals.
                    ReportData(Nval) = NComponentItem.Fields("refno").Value
                    Nval = Nval + 1
                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        ReportData(Nval) = fd(NComponentItem.Fields("dated").Value)
                    Else
                        ReportData(Nval) = Format(NComponentItem.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Nval = Nval + 1


                    If AppGlobals.Comp_CompanyDateType = AltDateType Then
                        ReportData(Nval) = fd(NComponentItem.Fields("duedate").Value)
                    Else
                        ReportData(Nval) = Format(NComponentItem.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    Nval = Nval + 1
                    ' The voucher number follows the same negative-vchcode rule as on issue rows.
                    If NComponentItem.Fields("vchcode").Value < 0 Then
                        ReportData(Nval) = Trim(NComponentItem.Fields("refno").Value)
                        Nval = Nval + 1
                    Else
                        ReportData(Nval) = Trim(NComponentItem.Fields("vchno").Value)
                        Nval = Nval + 1
                    End If
                    ReportData(Nval) = ms.Vchtype2ShortName(NComponentItem.Fields("vchtype").Value)
                    Nval = Nval + 1
                    ReportData(Nval) = NComponentItem.Fields("Iname").Value
                    Nval = Nval + 1

                    If NParameter.Fields("numberofparameter").Value = 1 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 2 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 3 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para3").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 4 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para3").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para4").Value
                        Nval = Nval + 1
                    ElseIf NParameter.Fields("numberofparameter").Value = 5 Then
                        ReportData(Nval) = NComponentItem.Fields("para1").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para2").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para3").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para4").Value
                        Nval = Nval + 1
                        ReportData(Nval) = NComponentItem.Fields("para5").Value
                        Nval = Nval + 1
                    End If

                    If ReportFilters(6) = "ALL" Then
                        ReportData(Nval) = NComponentItem.Fields("munit").Value
                        Nval = Nval + 1
                        ' The Ord. Qty cell stays blank on return rows.
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        ' mqty1 on return rows is the row's sum(Mainqty), stored negative, so it is
                        ' normally negative. Both branches add the magnitude, so the Adj. footer sums
                        ' absolute values: rows of -4 and 3 total 7.00.
                        If NComponentItem.Fields("mqty1").Value < 0 Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("mqty1").Value * -1), 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("mqty1").Value), 2)
                            Nval = Nval + 1
                        End If
                        ' tlmqty1 is NULL when the reference has no method 1 rows, since an SQL
                        ' SUM over no rows yields NULL. It is treated as 0 in that case.
                        If IsDBNull(NComponentItem.Fields("tlmqty1").Value) Then
                            Main_Item_challan_wise = 0
                        Else
                            Main_Item_challan_wise = NComponentItem.Fields("tlmqty1").Value
                        End If
                        ' The first return row seeds the balance with the issued total plus its
                        ' own signed quantity, and each later return row only adds its quantity.
                        ' Example: an issued total of 100 and returns of -30 and then -20 give 70
                        ' and then 50. The seed flag is never reset inside the row loop, which
                        ' fits the single reference the query returns.
                        If Main_Item_Challan_Started = 0 Then
                            Main_Total_Item_Challan = Main_Item_challan_wise + NComponentItem.Fields("mqty1").Value
                            Main_Item_Challan_Started = 1
                        Else
                            Main_Tot_Item_Challan_Wise = Main_Total_Item_Challan + NComponentItem.Fields("mqty1").Value
                            Main_Total_Item_Challan = Main_Tot_Item_Challan_Wise
                        End If
                        ' The balance is shown as a magnitude, so a balance of -15 appears as
                        ' 15.00, the same as a balance of +15.
                        If Main_Total_Item_Challan < 0 Then
                            ReportData(Nval) = FormatAmount(Main_Total_Item_Challan * -1, 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(Main_Total_Item_Challan, 2)
                            Nval = Nval + 1
                        End If
                        ' Price is the issued amount over the issued quantity, and Amount is that
                        ' price times the returned quantity made positive. Example: tlamt 5000,
                        ' tlmqty1 100 and mqty1 -30 give a Price of 50.00 and an Amount of
                        ' 1500.00. That amount goes into the same Amount footer that issue rows
                        ' feed.
                        If ReportFilters(7) = "Y" Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlmqty1").Value, 2)
                            Nval = Nval + 1
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlmqty1").Value * (NComponentItem.Fields("mqty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlmqty1").Value * (NComponentItem.Fields("mqty1").Value * -1)), 2)
                            Nval = Nval + 1
                        End If
                        ReportData(Nval) = NComponentItem.Fields("aunit").Value
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        ' The Adj. cell shows the magnitude of the alternate quantity and adds it
                        ' to its own footer, as in the main group.
                        If NComponentItem.Fields("aqty1").Value < 0 Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("aqty1").Value * -1), 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("aqty1").Value), 2)
                            Nval = Nval + 1
                        End If
                        If IsDBNull(NComponentItem.Fields("tlaqty1").Value) Then
                            Alt_Item_challan_wise = 0
                        Else
                            Alt_Item_challan_wise = NComponentItem.Fields("tlaqty1").Value
                        End If
                        ' The alternate balance is kept apart from the main and sub balances and
                        ' is seeded once, from tlaqty1.
                        If Alt_Item_Challan_Started = 0 Then
                            Alt_Total_Item_Challan = Alt_Item_challan_wise + NComponentItem.Fields("aqty1").Value
                            Alt_Item_Challan_Started = 1
                        Else
                            Alt_Tot_Item_Challan_Wise = Alt_Total_Item_Challan + NComponentItem.Fields("aqty1").Value
                            Alt_Total_Item_Challan = Alt_Tot_Item_Challan_Wise
                        End If
                        If Alt_Total_Item_Challan < 0 Then
                            ReportData(Nval) = FormatAmount(Alt_Total_Item_Challan * -1, 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(Alt_Total_Item_Challan, 2)
                            Nval = Nval + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlaqty1").Value, 2)
                            Nval = Nval + 1
                            ' Amount and its footer are filled only when the reference's issued
                            ' alternate total is nonzero. Otherwise the cell keeps the blank set
                            ' at the top of the row, while Nval still moves on so that the next
                            ' unit group stays aligned.
                            If Alt_Item_challan_wise <> 0 Then
                                ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlaqty1").Value * (NComponentItem.Fields("aqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                                Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlaqty1").Value * (NComponentItem.Fields("aqty1").Value * -1)), 2)
                            End If
                            Nval = Nval + 1
                        End If
                        ' The sub unit group repeats the alternate steps, using sqty1 and tlsqty1.
                        ReportData(Nval) = NComponentItem.Fields("sunit").Value
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        If NComponentItem.Fields("sqty1").Value < 0 Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("sqty1").Value * -1), 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("sqty1").Value), 2)
                            Nval = Nval + 1
                        End If
                        If IsDBNull(NComponentItem.Fields("tlsqty1").Value) Then
                            Sub_Item_challan_wise = 0
                        Else
                            Sub_Item_challan_wise = NComponentItem.Fields("tlsqty1").Value
                        End If
                        If Sub_Item_Challan_Started = 0 Then
                            Sub_Total_Item_Challan = Sub_Item_challan_wise + NComponentItem.Fields("sqty1").Value
                            Sub_Item_Challan_Started = 1
                        Else
                            Sub_Tot_Item_Challan_Wise = Sub_Total_Item_Challan + NComponentItem.Fields("sqty1").Value
                            Sub_Total_Item_Challan = Sub_Tot_Item_Challan_Wise
                        End If
                        If Sub_Total_Item_Challan < 0 Then
                            ReportData(Nval) = FormatAmount(Sub_Total_Item_Challan * -1, 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(Sub_Total_Item_Challan, 2)
                            Nval = Nval + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlsqty1").Value, 2)
                            Nval = Nval + 1
                            ' This is the same nonzero check as in the alternate group, here on
                            ' the issued sub total.
                            If Sub_Item_challan_wise <> 0 Then
                                ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlsqty1").Value * (NComponentItem.Fields("sqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                                Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlsqty1").Value * (NComponentItem.Fields("sqty1").Value * -1)), 2)
                            End If
                            Nval = Nval + 1
                        End If
                    Else
                        ' On a single-unit return row, qty1 and tlqty1 carry the unit chosen by
                        ' ReportFilters(6).
                        ReportData(Nval) = NComponentItem.Fields("unit").Value
                        Nval = Nval + 1
                        ReportData(Nval) = ""
                        Nval = Nval + 1
                        If NComponentItem.Fields("qty1").Value < 0 Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("qty1").Value * -1), 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("qty1").Value), 2)
                            Nval = Nval + 1
                        End If
                        If IsDBNull(NComponentItem.Fields("tlqty1").Value) Then
                            Item_challan_wise = 0
                        Else
                            Item_challan_wise = NComponentItem.Fields("tlqty1").Value
                        End If
                        ' The seeding is the same as in the ALL branch. With tlqty1 40 and returns
                        ' of -10, -5 and -5, the Pending column reads 30.00, 25.00 and 20.00.
                        If Item_Challan_Started = 0 Then
                            Total_Item_Challan = Item_challan_wise + NComponentItem.Fields("qty1").Value
                            Item_Challan_Started = 1
                        Else
                            Tot_Item_Challan_Wise = Total_Item_Challan + NComponentItem.Fields("qty1").Value
                            Total_Item_Challan = Tot_Item_Challan_Wise
                        End If
                        If Total_Item_Challan < 0 Then
                            ReportData(Nval) = FormatAmount(Total_Item_Challan * -1, 2)
                            Nval = Nval + 1
                        Else
                            ReportData(Nval) = FormatAmount(Total_Item_Challan, 2)
                            Nval = Nval + 1
                        End If
                        ' The price comes from the issued amount and quantity, not from this row's
                        ' own amt. Only the Amount value is added to the footer.
                        If ReportFilters(7) = "Y" Then
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlqty1").Value, 2)
                            Nval = Nval + 1
                            ReportData(Nval) = FormatAmount(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlqty1").Value * (NComponentItem.Fields("qty1").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(Nval))) = 0 Then Throw_Total_Footer(Nval) = 0
                            Throw_Total_Footer(Nval) = FormatAmount(CDbl(Throw_Total_Footer(Nval)) + CDbl(NComponentItem.Fields("tlamt").Value / NComponentItem.Fields("tlqty1").Value * (NComponentItem.Fields("qty1").Value * -1)), 2)
                            Nval = Nval + 1
                        End If
                    End If
                    ' Return rows get the same Tag format as issue rows, so both kinds can be
                    ' traced back to their voucher.
                    Rec_LItem = New ListViewItem(ReportData)
                    Rec_LItem.Tag = NComponentItem.Fields("vchcode").Value & ";" & NComponentItem.Fields("series").Value & ";" & NComponentItem.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Rec_LItem)

                End If

                ' The loop reaches EOF only through this MoveNext.
                NComponentItem.MoveNext()
            Loop

            ' This moves to the next parameterconfig row. If there is one, the columns are added
            ' again and the data query runs once more with the balances reset.
            NParameter.MoveNext()

        Loop

' This point is reached after a normal finish, after an abort inside the row loop, and after the
' early Refresh Report exit, so the view settings, flags and hidden progress bar apply on every
' path.
ReportEnd:
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Both global flags end True on every path. Because reportAbort is left True, the caller
        ' has to clear it before the next run.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets pending window messages run, so the hidden progress bar and the updated
        ' list are painted before control returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
