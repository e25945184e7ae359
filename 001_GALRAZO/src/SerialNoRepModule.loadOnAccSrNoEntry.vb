' Builds an on-account serial-number report in a ListView by comparing the quantity booked on each
' voucher item with the quantity recorded against it in itemserialnumer, and lists only the rows
' where the two differ. One SQL statement unions grouped tran2 voucher lines with grouped opening
' balances from masteropnitem, and both branches carry the same item filter taken from
' ReportFilters. The method resets the list and the header and footer labels, runs the query, then
' fills rows while adding column totals into Throw_Total_Footer. Those totals are finally passed
' to AddGridTotal. ReportReload is set on entry, so a later call with RefreshReport checked
' returns early.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class SerialNoRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 is the filter mode
    ''' (ALL, GROUP, ONE, SELECTED or CATEGORY), 3 is the group value, 4 is the item or category
    ''' name, and 5 equal to "Y" splits rows by location (mastercode2).
    ''' </summary>
    Public Sub loadOnAccSrNoEntry(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim bc As New ReportOptions
        Dim VchTypeFilter As String
        Dim i As Long

        Dim RcSOSrNoRep As ADODB.Recordset
        Dim smQry As String
        Dim chkdiffQty As Double

        ' When the report is already loaded and refresh is checked, only the progress bar is
        ' hidden; the list and labels keep their current contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            bc.tmpentercnt = True
            bc.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' The flag is set before any work, so an exit part way through the loop still counts as
        ' loaded.
        ReportReload = True
        LableHading.Text = "On Account Serial No Enteries"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ReportFooterClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The two filters differ only in whether voucher type 39 is excluded.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        With MastList.Columns
            .Add("Date", 100, HorizontalAlignment.Left)
            .Add("Type", 100, HorizontalAlignment.Left)
            .Add("Vch/Bill No", 100, HorizontalAlignment.Left)
            .Add("Party", 300, HorizontalAlignment.Left)
            .Add("Item", 100, HorizontalAlignment.Left)

            ' The optional Location column moves every later column one place right; colCnt
            ' follows the same rule, so each footer total stays under its own column.
            If ReportFilters.Item(5) = "Y" Then
                .Add("Location", 100, HorizontalAlignment.Left)
            End If
            .Add("Qty. In", 100, HorizontalAlignment.Right)
            .Add("Qty. Out", 100, HorizontalAlignment.Right)
            .Add("Serial No. Qty.", 100, HorizontalAlignment.Right)
            .Add("Difference", 100, HorizontalAlignment.Right)
        End With
        Call MergeRowCol(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call ReportFooterClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ONE and SELECTED give the same header, both taken from ReportFilters item 4.
        If ReportFilters.Item(2) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(2) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(2) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(4)
        Else
            Lbl_Header2.Text = "All Items"
        End If
        If (bc.Comp_CompanyDateType = LocCountry) Then
            Lbl_Header5.Text = "From : " & funcConvertSysDate(CDate(ReportFilters.Item(0))) & " To : " & funcConvertSysDate(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        ' Each row fills 9 slots, or 10 with Location; the remaining slots stay unused.
        Dim rowdata(20) As String
        Dim lvitem As ListViewItem
        Dim colCnt As Integer
        Call UpdateListViewWithCommaSeperatedValues("OnAccSrNoEntry", MastList)

        ' The outer select wraps the union so that one ORDER BY sorts both voucher rows and
        ' opening rows.
        smQry = " select * from ( "
        smQry = smQry & " select dated,seriescode,vchtype,vchno,vchcode,mastercode1 "
        If ReportFilters.Item(5) = "Y" Then
            smQry = smQry & " ,mastercode2"
            smQry = smQry & " ,(select name from master1 where code=tran2.mastercode2) as mcname"
        End If
        smQry = smQry & " ,(select name from master1 where code = tran2.mastercode1) as Iname"
        ' The party name comes from the v1 code on the tran1 header of the same voucher.
        smQry = smQry & " ,(select name from master1 as m where m.code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode))as party"
        ' Quantity and amount are summed per voucher and item (and per location when split); only
        ' qty is shown.
        smQry = smQry & " ,sum(v145) as qty , sum(v151) as amt "
        ' A correlated subquery totals the serial-number quantity for the same voucher and item,
        ' and for the same location when the split is on.
        smQry = smQry & " ,(select sum(mainqty) from itemserialnumer as isn where isn.vchcode=tran2.vchcode and isn.itemcode=tran2.mastercode1 "
        If ReportFilters.Item(5) = "Y" Then
            smQry = smQry & "  and isn.mccode=tran2.mastercode2 "
        End If
        smQry = smQry & " ) as refqty "
        smQry = smQry & " from tran2 where " & VchTypeFilter & " and trantype=1  "
        ' Whole vouchers are dropped when their tran1 header matches these adjrectype and vchtype
        ' combinations.
        smQry = smQry & " and vchcode not in (select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in (9,2)) "
        ' Both date bounds are inclusive.
        smQry = smQry & " and dated >=" & funcDateValueStore(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <=" & funcDateValueStore(CDate(ReportFilters.Item(1)), 0, False) & ""
        ' Only master1 items with mastertype 6 and a non-zero b7 are considered; the mode clauses
        ' below go inside this subquery, which is closed after them.
        smQry = smQry & " and mastercode1 in (select code from master1 where b7<>0 and mastertype=6  "
        If ReportFilters.Item(2) = "ALL" Then
            smQry = smQry & ""
        End If

        If ReportFilters.Item(2) = "GROUP" Then
            ' Whatever funcMasterGrpValueStore returns is placed directly before -1 inside the IN
            ' list.
            smQry = smQry & " and parentgrp in (" & funcMasterGrpValueStore(ReportFilters.Item(3)) & "-1) "
        End If
        If ReportFilters.Item(2) = "ONE" Then
            smQry = smQry & " and code = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 6, 0) & " "
        End If
        If ReportFilters.Item(2) = "SELECTED" Then
            ' bc.TempSelectedItem is inserted into the SQL as it stands, as the contents of the IN
            ' list.
            smQry = smQry & " and code in ( " & bc.TempSelectedItem & ") "
        End If
        If ReportFilters.Item(2) = "CATEGORY" Then
            smQry = smQry & " and code in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 121, 0) & ")"
        End If
        smQry = smQry & " )"

        smQry = smQry & " group by dated,seriescode,vchtype,vchno,vchcode,mastercode1"
        If ReportFilters.Item(5) = "Y" Then
            smQry = smQry & " ,mastercode2"
        End If
        smQry = smQry & " union all "
        ' Opening-balance rows fill the voucher columns with zeros or blanks, so the column list
        ' matches the voucher branch of the union.
        smQry = smQry & " select 0 as dated,0 as seriescode,0 as vchtype,'' as vchno,0 as vchcode,mastercode1"
        If ReportFilters.Item(5) = "Y" Then
            smQry = smQry & " ,mastercode2"
            smQry = smQry & " ,(select name from master1 where code=masteropnitem.mastercode2) as mcname"
        End If
        smQry = smQry & " ,(select name from master1 where code = masteropnitem.mastercode1) as Iname"
        smQry = smQry & " ,'' as party, sum(v1) as qty ,sum(v4) as amt"
        ' Serial numbers stored with vchcode 0 are matched against the opening quantity of the
        ' item.
        smQry = smQry & " ,(select sum(mainqty) from itemserialnumer as isn where isn.vchcode=0 and isn.itemcode=masteropnitem.mastercode1"
        If ReportFilters.Item(5) = "Y" Then
            smQry = smQry & " and mccode=masteropnitem.mastercode2"
        End If
        smQry = smQry & " ) as refqty"
        smQry = smQry & " from masteropnitem where   "

        ' This item filter repeats the one in the voucher branch and must be kept in step with it,
        ' or the two branches will cover different items.
        smQry = smQry & " mastercode1 in (select code from master1 where b7<>0 and mastertype=6  "
        If ReportFilters.Item(2) = "ALL" Then
            smQry = smQry & ""
        End If

        If ReportFilters.Item(2) = "GROUP" Then
            smQry = smQry & " and parentgrp in (" & funcMasterGrpValueStore(ReportFilters.Item(3)) & "-1) "
        End If
        If ReportFilters.Item(2) = "ONE" Then
            smQry = smQry & " and code = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 6, 0) & " "
        End If
        If ReportFilters.Item(2) = "SELECTED" Then
            smQry = smQry & " and code in ( " & bc.TempSelectedItem & ") "
        End If
        If ReportFilters.Item(2) = "CATEGORY" Then
            smQry = smQry & " and code in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(4), 121, 0) & ")"
        End If
        smQry = smQry & " )"

        smQry = smQry & " group by mastercode1 "
        If ReportFilters.Item(5) = "Y" Then
            smQry = smQry & " ,mastercode2 "
        End If
        smQry = smQry & " ) as v order by dated,vchno,vchcode"
        RcSOSrNoRep = New ADODB.Recordset
        RcSOSrNoRep = AppGlobals.QueryExecutor.RunSqlQueryReturn(smQry, 1)
        i = 1
        Dim qtyqty, refqty As Double
        ' The loop runs only when rows were returned and stops at EOF.
        If RcSOSrNoRep.RecordCount > 0 Then
            Do While RcSOSrNoRep.EOF <> True
                ' Checking reportAbort on each row lets the loop stop early; the recordset is
                ' closed before leaving.
                If bc.reportAbort = True Then
                    RcSOSrNoRep.Close()
                    Exit Sub
                End If
                ' Example: with 50 records, the 10th row sets the bar to (10/50)*100 = 20.
                PrgressBar.Value = (i / RcSOSrNoRep.RecordCount) * 100
                i = i + 1
                rowdata(0) = ""
                rowdata(1) = ""
                rowdata(2) = ""
                rowdata(3) = ""
                rowdata(4) = ""
                rowdata(5) = ""
                rowdata(6) = ""
                rowdata(7) = ""
                rowdata(8) = ""
                rowdata(9) = ""


                colCnt = 0
                qtyqty = 0
                refqty = 0
                ' chkdiffQty holds the unrounded difference, so any non-zero difference is listed.
                chkdiffQty = 0
                ' A null qty or refqty counts as 0, so a voucher item with no serial numbers gives
                ' a difference equal to its quantity, e.g. qty 5 and refqty null give a difference
                ' of 5.
                If Not (IsDBNull(RcSOSrNoRep.Fields("qty").Value)) Then
                    qtyqty = RcSOSrNoRep.Fields("qty").Value
                End If
                If Not (IsDBNull(RcSOSrNoRep.Fields("refqty").Value)) Then
                    refqty = RcSOSrNoRep.Fields("refqty").Value
                End If
                chkdiffQty = qtyqty - refqty

                ' Rows whose quantities match are skipped entirely, but i still advances for the
                ' progress bar.
                If chkdiffQty <> 0 Then

                    ' Opening rows carry dated 0, whose text has length 1, so their Date cell is
                    ' left blank.
                    If Len(RcSOSrNoRep.Fields("dated").Value) = 1 Then
                        rowdata(colCnt) = ""
                        colCnt = colCnt + 1
                    Else
                        If (bc.Comp_CompanyDateType = LocCountry) Then
                            rowdata(colCnt) = funcConvertSysDate(CDate(RcSOSrNoRep.Fields("dated").Value))
                        Else
                            rowdata(colCnt) = Format(CDate(RcSOSrNoRep.Fields("dated").Value), "dd-MM-yyyy")
                        End If
                        colCnt = colCnt + 1
                    End If
                    rowdata(colCnt) = AppGlobals.MasterData.Vchtype2ShortName(RcSOSrNoRep.Fields("VchType").Value)
                    colCnt = colCnt + 1

                    ' A null VchNo or party leaves the cell as the empty string set at the top of
                    ' the loop, while colCnt still advances.
                    If Not (IsDBNull(RcSOSrNoRep.Fields("VchNo").Value)) Then
                        rowdata(colCnt) = Trim(RcSOSrNoRep.Fields("VchNo").Value)
                    End If
                    colCnt = colCnt + 1
                    If Not (IsDBNull(RcSOSrNoRep.Fields("party").Value)) Then
                        rowdata(colCnt) = RcSOSrNoRep.Fields("party").Value
                    End If
                    colCnt = colCnt + 1
                    ' Iname is used without a null check.
                    rowdata(colCnt) = RcSOSrNoRep.Fields("Iname").Value
                    colCnt = colCnt + 1
                    If ReportFilters.Item(5) = "Y" Then
                        If Not (IsDBNull(RcSOSrNoRep.Fields("mcname").Value)) Then
                            rowdata(colCnt) = RcSOSrNoRep.Fields("mcname").Value
                        End If
                        colCnt = colCnt + 1
                    End If

                    ' Positive quantity goes to Qty. In and negative quantity to Qty. Out as its
                    ' absolute value; zero leaves both empty. Each case advances colCnt past both columns.
                    If qtyqty = 0 Then
                        ' A zero quantity can still produce a listed row here, because the
                        ' difference is then the negative of a non-zero serial quantity.
                        colCnt = colCnt + 2
                    End If
                    If qtyqty > 0 Then
                        rowdata(colCnt) = funcFormat(qtyqty, 2)
                        ' Throw_Total_Footer is indexed by colCnt, so it lines up with the
                        ' ListView columns; a blank slot is seeded with 0 before adding, e.g. qty
                        ' 3 in column 5 turns "" into 0 and then 3.
                        If Len(VB.Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                        Throw_Total_Footer(colCnt) = funcFormat(CDbl(Throw_Total_Footer(colCnt)) + qtyqty, 2)
                        colCnt = colCnt + 1
                        rowdata(colCnt) = ""
                        colCnt = colCnt + 1
                    End If

                    If qtyqty < 0 Then
                        rowdata(colCnt) = ""
                        colCnt = colCnt + 1
                        ' Example: qty -4 leaves Qty. In blank and puts 4 in Qty. Out, adding 4 to
                        ' that column's total.
                        rowdata(colCnt) = funcFormat((qtyqty * -1), 2)
                        If Len(VB.Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                        Throw_Total_Footer(colCnt) = funcFormat(CDbl(Throw_Total_Footer(colCnt)) + (qtyqty * -1), 2)
                        colCnt = colCnt + 1
                    End If
                    ' The serial-number quantity is always shown and totalled, including when it
                    ' is 0.
                    rowdata(colCnt) = funcFormat(refqty, 2)
                    If Len(VB.Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                    Throw_Total_Footer(colCnt) = funcFormat(CDbl(Throw_Total_Footer(colCnt)) + refqty, 2)
                    colCnt = colCnt + 1

                    ' The difference total sums the per-row differences.
                    rowdata(colCnt) = funcFormat(chkdiffQty, 2)
                    ' Differences are signed, so positive and negative rows offset each other in
                    ' this total.
                    If Len(VB.Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                    Throw_Total_Footer(colCnt) = funcFormat(CDbl(Throw_Total_Footer(colCnt)) + chkdiffQty, 2)
                    colCnt = colCnt + 1

                    Call AddLVItem(MastList, rowdata, 0, 1, 1, 1, 0)
                    lvitem = New ListViewItem(rowdata)
                    ' Voucher rows tag vchcode;vchtype;seriescode, while opening rows (vchtype 0)
                    ' put the item code in the first position.
                    If RcSOSrNoRep.Fields("vchtype").Value <> 0 Then
                        lvitem.Tag = RcSOSrNoRep.Fields("vchcode").Value & ";" & RcSOSrNoRep.Fields("VchType").Value & ";" & RcSOSrNoRep.Fields("seriescode").Value & " ;"
                    Else
                        lvitem.Tag = RcSOSrNoRep.Fields("mastercode1").Value & ";" & RcSOSrNoRep.Fields("VchType").Value & ";" & RcSOSrNoRep.Fields("seriescode").Value & " ;"
                    End If
                    MastList.Items.Add(lvitem)
                End If
                RcSOSrNoRep.MoveNext()
            Loop
        End If
        RcSOSrNoRep.Close()
        ' AddGridTotal receives the accumulated totals, and its return value replaces the array
        ' held by the caller.
        Throw_Total_Footer = AddGridTotal(MastList, Throw_Total_Footer)
        ' Both flags are set on normal completion, the same as on the early exit at the top.
        bc.tmpentercnt = True
        bc.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
