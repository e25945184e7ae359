' Builds a returnable-material receipt report for one item, party and reference, broken down by
' five parameter values, and fills a ListView with its rows. The method first checks a reload
' guard and clears the list. It then loads the item's group configuration, which decides how
' parameter filter text is turned into stored codes. For each parameterconfig row it builds a
' two-part UNION query over vchitemref (method=1 rows, then method=2 rows) and runs it. It walks
' the result, building one string array per row and adding running column totals into
' Throw_Total_Footer at the same index as the column. The progress bar, reportAbort and
' tmpentercnt are shared with the caller, and every exit ends in the BlankReport block.
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' Reads ReportFilters by position: 0 party name, 1 item name, 2 "ALL" or a single mc filter, 4
    ''' mc name, 5 and 6 from/to dates, 7 "Y" to show price columns, 8 numeric reference code, 9 to
    ''' 13 parameter values 1 to 5. Most arguments are ByRef so the caller sees the label, footer
    ''' and ReportReload changes.
    ''' </summary>
    Public Sub loadReturnableMaterialRcvParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RSet As ADODB.Recordset
        Dim RSet1 As ADODB.Recordset
        Dim wporderdata() As String
        Dim LI As ListViewItem
        Dim Index As Integer
        Dim wpQRY As String
        Dim ParaCode As Integer
        Dim itemcode As Long
        Dim vchcode As Long
        Dim refcode As Long
        Dim MstItemGrp As MasterConfig.udtMasterItemGrp
        ' Reload guard. On the first call ReportReload is False, so the report is built and the
        ' flag is set to True. A later call with RefreshReport checked skips the rebuild: it sets
        ' the abort flags and jumps straight to the finishing block, leaving the current rows in
        ' place.
        If RefreshReport.Checked And ReportReload Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint after the progress bar is hidden and before control jumps to
            ' the finishing block.
            Application.DoEvents()
            GoTo BlankReport
        Else
            ReportReload = True
        End If
        LableHading.Text = "Returnable Material Receive details with Parameters"
        ' Rows and columns are both cleared because the column set is added again below, and it
        ' differs depending on the price option.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' Item name (ReportFilters(1)) is turned into a master code and then into its parent group
        ' code, and that group's master record is loaded. Its ParameterConfigType chooses both the
        ' parameterconfig query here and how parameter names are resolved later.
        MstItemGrp = MA.LoadItemGrpMaster(SM.MasterCode2ParGrpCode(SM.MasterName2Code(ReportFilters(1), 6, 0)))

        ' Type 0 reads the configuration stored under item group code -1. Any other type reads the
        ' configuration of the item's parent group.
        If MstItemGrp.ParameterConfigType = 0 Then
            wpQRY = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            wpQRY = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & ")"
        End If
        RSet1 = New ADODB.Recordset
        RSet1 = QueryExecutor.RunSqlQueryReturn(wpQRY, 1)
        ' The whole report body, including adding the columns, runs once for each parameterconfig
        ' row returned. No rows means an empty list with no columns.
        If RSet1.RecordCount > 0 Then
            Do While Not RSet1.EOF
                ' Column order must match the wporderdata slot order filled below: 0 Date, 1 Due
                ' Date, 2 Vch. No., 3 Type, 4 Item Name, 5 Unit, 6 Ord. Qty., 7 Adj. Qty, then 8
                ' Price and 9 Amount.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                ' Price and Amount columns exist only when ReportFilters(7) is "Y". The row code
                ' tests the same flag, so the slots and columns stay aligned.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' Gives slots 0 to 40. Only slots 0 to 15 are blanked for each row, and only up to
                ' slot 9 are written.
                ReDim wporderdata(40)
                ' Starting at -1 makes the first row always differ from the "previous" voucher, so
                ' its date, number and type cells are printed.
                vchcode = -1
                refcode = -1
                itemcode = -1
                Dim sp As String = ""
                ' CLng raises an error if ReportFilters(8) is not numeric. The value is pasted
                ' into both UNION halves as the refcode filter.
                Dim RefFilter As Long = CLng(ReportFilters(8))
                Lbl_Header3.Text = "Para 1 : " & ReportFilters(9) & ",Para 2 : " & ReportFilters(10) & ",Para 3 : " & ReportFilters(11) & ",Para 4 : " & ReportFilters(12) & ",Para 5 : " & ReportFilters(13)
                Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
                ' Bikrami-dated companies show dates through ConvertD2BK. Others use dd-MM-yyyy,
                ' the same rule applied to each row's dates below.
                If Comp_CompanyDateType = COMPANYDATE_BIKRAMI Then
                    Lbl_Header5.Text = "From : " & ConvertD2BK(ReportFilters(5)) & " To : " & ConvertD2BK(ReportFilters(6))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                End If
                ' First UNION half. Names of the party, item and mc, and the series, are pulled by
                ' scalar subqueries. qty1 and amt are correlated sums over every matching row with
                ' the same para1 to para5, so each grouped row shows the total for its parameter
                ' combination, not its own line. opqty is fixed at 0 in this half.
                Dim Qry As String = "select * from(select dated,itemsrno,srno,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,para1,para2,para3,para4,para5,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                ' "ALL" leaves out the mccode condition. Any other value restricts the sums to the
                ' mc named in ReportFilters(4).
                If ReportFilters(2) = "ALL" Then
                    Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype  in(4) and ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1, 0 as opqty,"
                    Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Qry = Qry & ",(select sum(amount) from vchitemref as ip where ip.vchtype  in(4) and ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                Else
                    Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype  in(4) and ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & SM.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1, 0 as opqty,"
                    Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Qry = Qry & ",(select sum(amount) from vchitemref as ip where ip.vchtype  in(4) and ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & SM.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                End If
                ' Restricts the outer rows to vchtype 4, method=1, the chosen reference, item and
                ' party.
                Qry = Qry & "  from vchitemref where vchtype  in(4) and method=1 and refcode=" & RefFilter & " and itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & "  " & ""
                ' Both bounds are converted to the stored date format by ConvertDate2VoucherDate
                ' and are inclusive.
                Qry = Qry & "  and dated>=" & ConvertDate2VoucherDate(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & ConvertDate2VoucherDate(CDate(ReportFilters(6)), 0, False) & ""
                ' Each non-empty parameter filter is looked up by name. A result of 0 compares the
                ' column to the text as typed. Any other code compares it to '@#@#@#' followed by
                ' the code. For example, a para1 filter resolving to 15 adds " and para1 =
                ' '@#@#@#15'". Type 0 passes -1 to the lookup instead of a group code.
                If MstItemGrp.ParameterConfigType = 0 Then
                    If ReportFilters(9) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(9), 1, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para1 = '" & ReportFilters(9) & "'" Else sp = sp & " and para1 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(10) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(10), 2, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para2 = '" & ReportFilters(10) & "'" Else sp = sp & " and para2 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(11), 3, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para3 = '" & ReportFilters(11) & "'" Else sp = sp & " and para3 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(12), 4, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para4 = '" & ReportFilters(12) & "'" Else sp = sp & " and para4 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(13) <> "" Then

                        ParaCode = SM.MasterParaName2Code(ReportFilters(13), 5, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para5 = '" & ReportFilters(13) & "'" Else sp = sp & " and para5 = '@#@#@#" & ParaCode & "'"
                    End If
                Else
                    ' itemcode is reused here to hold the parent group code of the item, which
                    ' scopes the parameter-name lookups.
                    itemcode = SM.MasterCode2ParGrpCode(SM.MasterName2Code(ReportFilters(1), 6, 0))
                    If ReportFilters(9) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(9), 1, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para1 = '" & ReportFilters(9) & "'" Else sp = sp & " and para1 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(10) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(10), 2, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para2 = '" & ReportFilters(10) & "'" Else sp = sp & " and para2 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(11), 3, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para3 = '" & ReportFilters(11) & "'" Else sp = sp & " and para3 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(12), 4, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para4 = '" & ReportFilters(12) & "'" Else sp = sp & " and para4 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(13) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(13), 5, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para5 = '" & ReportFilters(13) & "'" Else sp = sp & " and para5 = '@#@#@#" & ParaCode & "'"
                    End If
                End If
                ' Parameter conditions go after the date range and before the optional mc
                ' condition.
                Qry = Qry & sp
                If ReportFilters(2) = "ALL" Then
                Else
                    Qry = Qry & " and mccode =" & SM.MasterName2Code(ReportFilters(4), 11, 0) & " "
                End If
                ' Grouping on every selected key column collapses identical detail rows. The
                ' result is wrapped as derived table v so the two halves can be joined by UNION
                ' ALL.
                Qry = Qry & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,para1,para2,para3,para4,para5,partycode) as v "

                ' UNION ALL keeps every row from both halves. Result columns are matched by
                ' position and take their names from the first half, so recqty1 below is read as
                ' qty1, adjdated as dated and adjseries as series.
                Qry = Qry & " union all "
                ' Second UNION half, for method=2 rows. Its date, voucher number, code and type
                ' are taken by subqueries from method=2 rows with the same reference and item, and
                ' the series from tran1 for that voucher.
                Qry = Qry & "select * from(select (select dated from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.refcode=" & RefFilter & " and v.itemcode=vchitemref.itemcode) as adjdated,itemsrno,srno,(select vchno from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchno,(select vchcode from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchcode,(select vchtype from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where  t.vchtype in(select vchtype from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.refcode=" & RefFilter & " and v.itemcode=vchitemref.itemcode) and t.vchcode in(select vchcode from vchitemref as v where v.refcode=" & RefFilter & "  and v.method=2 and v.refcode=" & RefFilter & " and v.itemcode=vchitemref.itemcode)) as adjseries,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                If ReportFilters(2) = "ALL" Then
                    ' Here the qty1 position holds the method=2 quantity total. opqty holds the
                    ' method=1 total for the same parameter combination, which the price
                    ' calculation divides by.
                    Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefFilter & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefFilter & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as opqty,"
                    Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    ' amt is the method=1 amount total in both halves, so price can always be
                    ' derived from the original amount.
                    Qry = Qry & ",(select sum(amount) from vchitemref as ip where ip.vchtype  in(4) and ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                Else
                    Qry = Qry & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & SM.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefFilter & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & SM.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefFilter & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as opqty,"
                    Qry = Qry & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                    Qry = Qry & ",(select sum(amount) from vchitemref as ip where ip.vchtype  in(4) and ip.rectype = 23 and ip.itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & " and ip.mccode=" & SM.MasterName2Code(ReportFilters(4), 11, 0) & "  and ip.vchtype<>0   and ip.refcode=" & RefFilter & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                End If
                ' This half has no vchtype restriction, unlike the first half.
                Qry = Qry & "  from vchitemref where method=2 and refcode=" & RefFilter & " and itemcode=" & SM.MasterName2Code(ReportFilters(1), 6, 0) & " and partycode=" & SM.MasterName2Code(ReportFilters(0), 2, 0) & "  " & ""
                Qry = Qry & "  and dated>=" & ConvertDate2VoucherDate(CDate(ReportFilters(5)), 0, False) & "  and dated<=" & ConvertDate2VoucherDate(CDate(ReportFilters(6)), 0, False) & ""

                ' sp is not reset, so the first half's conditions are appended again together with
                ' these. Repeated AND conditions select the same rows.
                If MstItemGrp.ParameterConfigType = 0 Then
                    If ReportFilters(9) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(9), 1, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para1 = '" & ReportFilters(9) & "'" Else sp = sp & " and para1 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(10) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(10), 2, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para2 = '" & ReportFilters(10) & "'" Else sp = sp & " and para2 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(11), 3, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para3 = '" & ReportFilters(11) & "'" Else sp = sp & " and para3 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(12), 4, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para4 = '" & ReportFilters(12) & "'" Else sp = sp & " and para4 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(13) <> "" Then

                        ParaCode = SM.MasterParaName2Code(ReportFilters(13), 5, 0, -1)
                        If ParaCode = 0 Then sp = sp & " and para5 = '" & ReportFilters(13) & "'" Else sp = sp & " and para5 = '@#@#@#" & ParaCode & "'"
                    End If
                Else
                    itemcode = SM.MasterCode2ParGrpCode(SM.MasterName2Code(ReportFilters(1), 6, 0))
                    If ReportFilters(9) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(9), 1, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para1 = '" & ReportFilters(9) & "'" Else sp = sp & " and para1 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(10) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(10), 2, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para2 = '" & ReportFilters(10) & "'" Else sp = sp & " and para2 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(11) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(11), 3, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para3 = '" & ReportFilters(11) & "'" Else sp = sp & " and para3 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(12) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(12), 4, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para4 = '" & ReportFilters(12) & "'" Else sp = sp & " and para4 = '@#@#@#" & ParaCode & "'"
                    End If
                    If ReportFilters(13) <> "" Then
                        ParaCode = SM.MasterParaName2Code(ReportFilters(13), 5, 0, itemcode)
                        If ParaCode = 0 Then sp = sp & " and para5 = '" & ReportFilters(13) & "'" Else sp = sp & " and para5 = '@#@#@#" & ParaCode & "'"
                    End If
                End If
                Qry = Qry & sp
                If ReportFilters(2) = "ALL" Then
                Else
                    Qry = Qry & " and mccode =" & SM.MasterName2Code(ReportFilters(4), 11, 0) & " "
                End If

                ' The ORDER BY applies to the whole UNION. Rows of one voucher and reference come
                ' out next to each other, which the blank-repeat logic below depends on.
                Qry = Qry & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,para1,para2,para3,para4,para5,partycode) as v order by dated,vchcode,itemsrno,srno,refcode"

                RSet = New ADODB.Recordset
                RSet = QueryExecutor.RunSqlQueryReturn(Qry, 1)

                ' PI counts rows for the progress bar. With 3 rows the value goes 33, 67, 100,
                ' since the Double result is rounded into the Integer property.
                Dim PI As Integer
                PI = 1
                Do While Not RSet.EOF
                    ' Setting reportAbort to True stops the fill at the next row and jumps to the
                    ' finishing block. Rows already added stay in the list.
                    If reportAbort Then GoTo BlankReport
                    PrgressBar.Value = PI / RSet.RecordCount * 100
                    PI = PI + 1
                    ' The array is reused for every row, so the visible slots are blanked first to
                    ' stop values carrying over from the previous row.
                    wporderdata(0) = ""
                    wporderdata(1) = ""
                    wporderdata(2) = ""
                    wporderdata(3) = ""
                    wporderdata(4) = ""
                    wporderdata(5) = ""
                    wporderdata(6) = ""
                    wporderdata(7) = ""
                    wporderdata(8) = ""
                    wporderdata(9) = ""
                    wporderdata(10) = ""
                    wporderdata(11) = ""
                    wporderdata(12) = ""
                    wporderdata(13) = ""
                    wporderdata(14) = ""
                    wporderdata(15) = ""
                    Index = 0
                    ' Date, due date, number and type are printed only when vchcode or refcode
                    ' changes. For example, rows (10,5), (10,5), (11,5) print these cells on the
                    ' first and third rows only; the second shows four blanks.
                    If vchcode <> RSet.Fields("vchcode").Value Or refcode <> RSet.Fields("refcode").Value Then
                        If Comp_CompanyDateType = COMPANYDATE_BIKRAMI Then
                            wporderdata(Index) = ConvertD2BK(RSet.Fields("dated").Value)
                        Else
                            wporderdata(Index) = Format(RSet.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        Index = Index + 1
                        If Comp_CompanyDateType = COMPANYDATE_BIKRAMI Then
                            wporderdata(Index) = ConvertD2BK(RSet.Fields("duedate").Value)
                        Else
                            wporderdata(Index) = Format(RSet.Fields("duedate").Value, "dd-MM-yyyy")
                        End If
                        Index = Index + 1
                        ' A negative vchcode shows the reference number in the Vch. No. column
                        ' instead of the voucher number.
                        If RSet.Fields("vchcode").Value < 0 Then
                            wporderdata(Index) = Trim(RSet.Fields("refno").Value)
                            Index = Index + 1
                        Else
                            wporderdata(Index) = Trim(RSet.Fields("vchno").Value)
                            Index = Index + 1
                        End If
                        wporderdata(Index) = SM.Vchtype2ShortName(RSet.Fields("vchtype").Value)
                        Index = Index + 1
                    Else
                        wporderdata(Index) = ""
                        Index = Index + 1
                        wporderdata(Index) = ""
                        Index = Index + 1
                        wporderdata(Index) = ""
                        Index = Index + 1
                        wporderdata(Index) = ""
                        Index = Index + 1
                    End If
                    ' Saved after the cells are built, so the next row is compared with this one.
                    vchcode = RSet.Fields("vchcode").Value
                    refcode = RSet.Fields("refcode").Value
                    wporderdata(Index) = RSet.Fields("Iname").Value
                    Index = Index + 1
                    ' A null quantity leaves unit, quantity and price cells blank and adds nothing
                    ' to the totals. The row still shows its voucher cells and item name.
                    If Not IsDBNull(RSet.Fields("qty1").Value) Then
                        wporderdata(Index) = RSet.Fields("unit").Value
                        Index = Index + 1
                        ' A positive qty1 goes to Ord. Qty (slot 6). A negative one goes to Adj.
                        ' Qty (slot 7) as a positive number. Zero leaves both blank.
                        If RSet.Fields("qty1").Value > 0 Then
                            wporderdata(Index) = ConvertToTwoDecimal_Total(RSet.Fields("qty1").Value, 2)
                            ' Footer totals are strings indexed like the columns. An empty cell is
                            ' seeded with 0 so the addition converts to a number. For example, ""
                            ' becomes 0, then 0 + 12.5 is stored as 12.50.
                            If Len(Trim(Throw_Total_Footer(Index))) = 0 Then
                                Throw_Total_Footer(Index) = 0
                            End If
                            Throw_Total_Footer(Index) = ConvertToTwoDecimal_Total(Throw_Total_Footer(Index) + CDbl(RSet.Fields("qty1").Value), 2)
                            Index = Index + 1
                        Else
                            wporderdata(Index) = ""
                            Index = Index + 1
                        End If
                        If RSet.Fields("qty1").Value < 0 Then
                            wporderdata(Index) = ConvertToTwoDecimal_Total(RSet.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Index))) = 0 Then
                                Throw_Total_Footer(Index) = 0
                            End If
                            Throw_Total_Footer(Index) = ConvertToTwoDecimal_Total(Throw_Total_Footer(Index) + CDbl(RSet.Fields("qty1").Value * -1), 2)
                            Index = Index + 1
                        Else
                            wporderdata(Index) = ""
                            Index = Index + 1
                        End If


                        ' For a negative qty1, price is amt / opqty (method=1 amount over method=1
                        ' quantity), and amount is that price times the returned quantity. For
                        ' example, amt 500, opqty 10 and qty1 -4 give price 50.00 and amount
                        ' 200.00. Otherwise price is amt / qty1 and amount is amt.
                        If ReportFilters(7) = "Y" Then
                            If RSet.Fields("qty1").Value < 0 Then
                                wporderdata(Index) = ConvertToTwoDecimal_Total(RSet.Fields("amt").Value / RSet.Fields("opqty").Value, 2)
                                Index = Index + 1
                                wporderdata(Index) = ConvertToTwoDecimal_Total((RSet.Fields("amt").Value / RSet.Fields("opqty").Value) * (RSet.Fields("qty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(Index))) = 0 Then
                                    Throw_Total_Footer(Index) = 0
                                End If
                                Throw_Total_Footer(Index) = ConvertToTwoDecimal_Total(Throw_Total_Footer(Index) + CDbl((RSet.Fields("amt").Value / RSet.Fields("opqty").Value) * (RSet.Fields("qty1").Value * -1)), 2)
                                Index = Index + 1
                            Else
                                wporderdata(Index) = ConvertToTwoDecimal_Total(RSet.Fields("amt").Value / RSet.Fields("qty1").Value, 2)
                                Index = Index + 1
                                wporderdata(Index) = ConvertToTwoDecimal_Total(RSet.Fields("amt").Value, 2)
                                If Len(Trim(Throw_Total_Footer(Index))) = 0 Then
                                    Throw_Total_Footer(Index) = 0
                                End If
                                Throw_Total_Footer(Index) = ConvertToTwoDecimal_Total(Throw_Total_Footer(Index) + CDbl(RSet.Fields("amt").Value), 2)
                                Index = Index + 1
                            End If
                        End If
                    End If
                    ' The first array element becomes the item text and the rest become subitems,
                    ' in column order.
                    LI = New ListViewItem(wporderdata)
                    ' The tag packs vchcode, series and vchtype separated by semicolons, with a
                    ' trailing semicolon. Series comes from the first half's column name.
                    LI.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("series").Value & ";" & RSet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LI)
                    RSet.MoveNext()
                Loop
                ' Moves to the next parameterconfig row, which repeats the columns and query for
                ' it.
                RSet1.MoveNext()
            Loop
        End If
' Reached by the reload guard, by an abort, and by normal completion. In each case it sets the
' list to details view with grid lines and full-row select, and hides the progress bar.
BlankReport:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True at the end of every run.
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
