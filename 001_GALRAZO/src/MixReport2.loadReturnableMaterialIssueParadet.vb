' Builds a returnable-material-issue report with parameters into a ListView for one party, one
' item and one reference code. It fills the header labels from ReportFilters, then runs one SQL
' statement that unions issue rows (method=1, vchtype 11) with adjustment rows (method=2). It
' writes one list row per record, with quantity columns and optional price and amount columns, and
' adds each figure into Throw_Total_Footer at the same column index. The same call also acts as a
' stop switch: when RefreshReport is checked and ReportReload is already True, it only raises the
' abort flags and hides the progress bar. ReportFilters is read by position: 0 party name, 1 item
' name, 2 "ALL" or a machine-code choice, 4 machine-code name, 5 and 6 the from and to dates, 7
' "Y" for price columns, 8 reference code, and 9 to 13 the five parameter values.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportReload is passed ByRef and set to True whenever a load starts, so the caller's flag
    ''' decides whether the next call with RefreshReport checked aborts instead of reloading.
    ''' Throw_Total_Footer is also ByRef, and its entries are indexed by list column, so the caller
    ''' sees the running totals after the call returns.
    ''' </summary>
    Public Sub loadReturnableMaterialIssueParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' Holds one list row. The whole array goes to the ListViewItem constructor, so every one
        ' of the 41 elements becomes a sub-item, but only those up to the column count are shown.
        Dim SList(40) As String
        Dim PAvailable As Integer
        ' The item group's configuration; its ParameterConfigType picks which parameterconfig row
        ' is queried and which overload of the parameter-name lookup is used.
        Dim Mitems As MasterConfig.udtMasterItemGrp
        Dim PCode As Long
        Dim ParaString As String
        Dim PCnt As Integer
        ' LastVch and LastRefcode keep the previous row's voucher code and reference code, so the
        ' date, due-date, number and type cells are printed only when either value changes.
        Dim LastVch As Long
        Dim LastRefcode As Long

        ' Abort path: a second call while a report is loaded with auto-refresh checked stops the
        ' running loop through reportAbort instead of starting a new load.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint and process pending events, so the hidden progress bar and the
            ' abort flag take effect before control returns.
            System.Windows.Forms.Application.DoEvents()

        Else
            ' Marks a load as started, so the next call with RefreshReport checked takes the abort
            ' path above.
            ReportReload = True


            LableHading.Text = "Returnable Material Issue details with Parameters"

            ' Clearing both items and columns lets the columns be re-added below in a fixed order
            ' that the SList indices rely on.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            hideall(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            hideall(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item name from filter 1 becomes a master code (type 6), then its parent group
            ' code, which is used to load the group's configuration.
            Mitems = MasterSettings.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters(1), 6)))
            Dim PSql As String
            Dim PRst As ADODB.Recordset
            ' With ParameterConfigType 0 the configuration row stored under itemgrpcode -1 is
            ' read. Otherwise the row for the item's parent group is read through a subquery on
            ' master1.
            If Mitems.ParameterConfigType = 0 Then
                PSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                PSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterService.MasterName2Code(ReportFilters(1), 6) & ")"
            End If
            PRst = New ADODB.Recordset
            PRst = ExecuteQuery.RunSqlQueryReturn(PSql, 1)
            ' If no parameterconfig row matches, nothing below runs and the list is left with no
            ' columns or rows; only the final view settings are applied.
            If PRst.RecordCount > 0 Then
                ' The body runs once for each parameterconfig row returned; the row's fields
                ' themselves are not read.
                Do While PRst.EOF = False

                    ' Column order fixes the SList and footer indices used later: 0 Date, 1 Due
                    ' Date, 2 Vch. No., 3 Type, 4 Item Name, 5 Unit, 6 Ord. Qty., 7 Adj. Qty, and,
                    ' when prices are shown, 8 Price and 9 Amount.
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
                    MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

                    MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)

                    ' Price and Amount columns exist only when filter 7 is "Y". The row-building
                    ' code checks the same flag, so cell positions and columns stay aligned.
                    If ReportFilters(7) = "Y" Then
                        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                    End If

                    Dim ListItem As ListViewItem
                    Dim ItemCode As Long

                    ' Resetting to -1 before the records are read makes the first record print its
                    ' date, due date, number and type cells.
                    LastVch = -1
                    LastRefcode = -1
                    ItemCode = -1
                    ParaString = ""

                    ' Header labels echo the chosen filters: the five parameter values, the party,
                    ' the item and the date range.
                    Lbl_Header3.Text = "Para 1 : " & ReportFilters(9) & ",Para 2 : " & ReportFilters(10) & ",Para 3 : " & ReportFilters(11) & ",Para 4 : " & ReportFilters(12) & ",Para 5 : " & ReportFilters(13)
                    Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(1)

                    ' Under the DBEngDate setting, dates go through DateToString; otherwise they
                    ' use the fixed dd-MM-yyyy pattern. The same choice is made for each row's
                    ' dates further down.
                    If AppGlobals.Comp_CompanyDateType = DBEngDate Then
                        Lbl_Header5.Text = "From : " & DateToString(CDate(ReportFilters(5))) & " To : " & DateToString(CDate(ReportFilters(6)))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                    End If


                    Dim SqlStr As String

                    ' First half of the union: issue rows with lookups for machine name
                    ' (mastertype 11), voucher series from tran1, party name and item name. The
                    ' column order here sets the column names and positions for the whole union.
                    SqlStr = "select * from(select dated,itemsrno,srno,vchno,vchcode,vchtype,refcode,refno,duedate,itemcode,bincode,para1,para2,para3,para4,para5,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                    ' With "ALL", the sums cover every machine code. Otherwise each subquery and
                    ' the outer filter also require the machine code named in filter 4.
                    If ReportFilters(2) = "ALL" Then
                        ' qty1 sums Mainqty over all rectype 6 issue rows (method=1, vchtype 11)
                        ' for the same party, item and reference whose five parameters match the
                        ' current row. Rows sharing a parameter set therefore show the same total,
                        ' and opqty is fixed at 0 in this half.
                        SqlStr = SqlStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters(8)) & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1, 0 as opqty,"
                        ' Unit name comes from the item master's v1 field, which is looked up
                        ' again in master1.
                        SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        ' amt sums the amount of the same issue rows that qty1 sums, matched on
                        ' the same five parameters.
                        SqlStr = SqlStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters(8)) & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                    Else
                        SqlStr = SqlStr & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(4), 11) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters(8)) & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1, 0 as opqty,"
                        SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        SqlStr = SqlStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(4), 11) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters(8)) & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                    End If
                    ' The outer filter limits the rows to issue vouchers of type 11 for the chosen
                    ' reference, item and party.
                    SqlStr = SqlStr & "  from vchitemref where vchtype in(11) and method=1 and refcode=" & Val(ReportFilters(8)) & " and itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & "  "
                    ' Under DBEngDate the filter dates go through AmtStrMDY before AmtStrDBFormat;
                    ' otherwise they are parsed with CDate first.
                    If AppGlobals.Comp_CompanyDateType = DBEngDate Then
                        SqlStr = SqlStr & "  and dated>=" & AmtStrDBFormat(AmtStrMDY(ReportFilters(5)), 0, False) + "  and dated<=" & AmtStrDBFormat(AmtStrMDY(ReportFilters(6)), 0, False) + ""
                    Else
                        SqlStr = SqlStr & "  and dated>=" & AmtStrDBFormat(CDate(ReportFilters(5)), 0, False) + "  and dated<=" & AmtStrDBFormat(CDate(ReportFilters(6)), 0, False) + ""
                    End If

                    If Mitems.ParameterConfigType = 0 Then
                        If ReportFilters(9) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(9), 1)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para1 = '" & ReportFilters(9) & "'"
                            Else
                                ParaString = ParaString & " and para1 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(10) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(10), 2)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para2 = '" & ReportFilters(10) & "'"
                            Else
                                ParaString = ParaString & " and para2 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(11) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(11), 3)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para3 = '" & ReportFilters(11) & "'"
                            Else
                                ParaString = ParaString & " and para3 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(12) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(12), 4)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para4 = '" & ReportFilters(12) & "'"
                            Else
                                ParaString = ParaString & " and para4 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(13) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(13), 5)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para5 = '" & ReportFilters(13) & "'"
                            Else
                                ParaString = ParaString & " and para5 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                    Else
                        PCode = MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters(1), 6))

                        If ReportFilters(9) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(9), 1, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para1 = '" & ReportFilters(9) & "'"
                            Else
                                ParaString = ParaString & " and para1 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(10) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(10), 2, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para2 = '" & ReportFilters(10) & "'"
                            Else
                                ParaString = ParaString & " and para2 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(11) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(11), 3, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para3 = '" & ReportFilters(11) & "'"
                            Else
                                ParaString = ParaString & " and para3 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(12) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(12), 4, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para4 = '" & ReportFilters(12) & "'"
                            Else
                                ParaString = ParaString & " and para4 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(13) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(13), 5, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para5 = '" & ReportFilters(13) & "'"
                            Else
                                ParaString = ParaString & " and para5 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If

                    End If

                    ' The machine-code filter is added only when filter 2 is not "ALL", matching
                    ' the restriction already placed inside the subqueries.
                    If ReportFilters(2) = "ALL" Then
                    Else
                        SqlStr = SqlStr & " and mccode =" & MasterService.MasterName2Code(ReportFilters(4), 11) & " "
                    End If

                    ' Grouping by every raw column that is selected merges identical rows. The
                    ' derived columns are all scalar subqueries, so they need no aggregation.
                    SqlStr = SqlStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,para1,para2,para3,para4,para5,partycode) as v"
                    ' UNION ALL keeps duplicates between the halves and matches columns by
                    ' position. The second select must therefore list its columns in the same
                    ' order as the first.
                    SqlStr = SqlStr & " union all "
                    ' Second half: adjustment rows. Date, voucher number, voucher code and voucher
                    ' type come from the method=2 row for this reference and item, so they sit
                    ' under the dated, vchno, vchcode and vchtype columns of the first half.
                    ' adjseries takes the place of series.
                    SqlStr = SqlStr & "select * from(select (select dated from vchitemref as v where v.refcode=" & Val(ReportFilters(8)) & "  and v.method=2 and v.refcode=" & Val(ReportFilters(8)) & " and v.itemcode=vchitemref.itemcode) as adjdated,itemsrno,srno,(select vchno from vchitemref as v where v.refcode=" & Val(ReportFilters(8)) & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchno,(select vchcode from vchitemref as v where v.refcode=" & Val(ReportFilters(8)) & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchcode,(select vchtype from vchitemref as v where v.refcode=" & Val(ReportFilters(8)) & "  and v.method=2 and v.itemcode=vchitemref.itemcode) as adjvchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,(select seriescode from tran1 as t where  t.vchtype in(select vchtype from vchitemref as v where v.refcode=" & Val(ReportFilters(8)) & "  and v.method=2 and v.refcode=" & Val(ReportFilters(8)) & " and v.itemcode=vchitemref.itemcode) and t.vchcode in(select vchcode from vchitemref as v where v.refcode=" & Val(ReportFilters(8)) & "  and v.method=2 and v.refcode=" & Val(ReportFilters(8)) & " and v.itemcode=vchitemref.itemcode)) as adjseries,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                    If ReportFilters(2) = "ALL" Then
                        ' recqty1 sits in qty1's position, so the row loop reads the method=2
                        ' adjusted quantity as qty1. opqty here is the matching method=1 issue
                        ' total, which the price column uses for negative quantities.
                        SqlStr = SqlStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as opqty,"
                        SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        ' amt in this half is still the sum of issue amounts (method=1, vchtype
                        ' 11), so an adjustment row's value is priced from the issue side.
                        SqlStr = SqlStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters(8)) & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                    Else
                        SqlStr = SqlStr & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(4), 11) & "  and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & Val(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1,(select sum(Mainqty) from vchitemref as ip where ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(4), 11) & "  and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & Val(ReportFilters(8)) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as opqty,"
                        SqlStr = SqlStr & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                        SqlStr = SqlStr & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(11) and ip.rectype = 6 and ip.itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and ip.mccode=" & MasterService.MasterName2Code(ReportFilters(4), 11) & "  and ip.vchtype<>0   and ip.refcode=" & Val(ReportFilters(8)) & " and ip.method=1 and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"
                    End If
                    ' The outer filter takes only method=2 rows for the same reference, item and
                    ' party; there is no voucher-type restriction in this half.
                    SqlStr = SqlStr & "  from vchitemref where method=2 and refcode=" & Val(ReportFilters(8)) & " and itemcode=" & MasterService.MasterName2Code(ReportFilters(1), 6) & " and partycode=" & MasterService.MasterName2Code(ReportFilters(0), 2) & "  "
                    ' This half always converts the filter dates with CDate, whatever the
                    ' date-type setting.
                    SqlStr = SqlStr & "  and dated>=" & AmtStrDBFormat(CDate(ReportFilters(5)), 0, False) + "  and dated<=" & AmtStrDBFormat(CDate(ReportFilters(6)), 0, False) + ""
                    If Mitems.ParameterConfigType = 0 Then
                        If ReportFilters(9) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(9), 1)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para1 = '" & ReportFilters(9) & "'"
                            Else
                                ParaString = ParaString & " and para1 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(10) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(10), 2)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para2 = '" & ReportFilters(10) & "'"
                            Else
                                ParaString = ParaString & " and para2 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(11) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(11), 3)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para3 = '" & ReportFilters(11) & "'"
                            Else
                                ParaString = ParaString & " and para3 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(12) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(12), 4)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para4 = '" & ReportFilters(12) & "'"
                            Else
                                ParaString = ParaString & " and para4 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(13) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(13), 5)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para5 = '" & ReportFilters(13) & "'"
                            Else
                                ParaString = ParaString & " and para5 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If

                    Else
                        PCode = MasterService.MasterCode2ParGrpCode(MasterService.MasterName2Code(ReportFilters(1), 6))


                        If ReportFilters(9) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(9), 1, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para1 = '" & ReportFilters(9) & "'"
                            Else
                                ParaString = ParaString & " and para1 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(10) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(10), 2, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para2 = '" & ReportFilters(10) & "'"
                            Else
                                ParaString = ParaString & " and para2 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(11) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(11), 3, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para3 = '" & ReportFilters(11) & "'"
                            Else
                                ParaString = ParaString & " and para3 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(12) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(12), 4, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para4 = '" & ReportFilters(12) & "'"
                            Else
                                ParaString = ParaString & " and para4 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                        If ReportFilters(13) <> "" Then
                            PAvailable = MasterService.MasterParaName2Code(ReportFilters(13), 5, , PCode)
                            If PAvailable = 0 Then
                                ParaString = ParaString & " and para5 = '" & ReportFilters(13) & "'"
                            Else
                                ParaString = ParaString & " and para5 = '" & "@#@#@#" & PAvailable & "'"
                            End If
                        End If
                    End If

                    If ReportFilters(2) = "ALL" Then
                    Else
                        SqlStr = SqlStr & " and mccode =" & MasterService.MasterName2Code(ReportFilters(4), 11) & " "
                    End If

                    ' The ORDER BY after the second derived table sorts the whole union, so issue
                    ' and adjustment rows are interleaved by date, then voucher code, item serial
                    ' and serial, then reference code.
                    SqlStr = SqlStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,itemsrno,srno,bincode,mccode,para1,para2,para3,para4,para5,partycode) as v order by dated,vchcode,itemsrno,srno,refcode"

                    Dim QryRec As New Recordset
                    ' All list rows come from this single recordset. Its RecordCount feeds the
                    ' progress bar below.
                    QryRec = ExecuteQuery.RunSqlQueryReturn(SqlStr, 1)

                    Dim RCnt As Integer
                    RCnt = 1
                    ' Exit Do inside this While leaves the enclosing Do loop too, so an abort
                    ' skips any remaining config rows and goes straight to the final view
                    ' settings.
                    While QryRec.EOF = False
                        If AppGlobals.reportAbort = True Then
                            Exit Do
                        End If
                        ' Percentage of records handled so far. For example, the 25th of 50
                        ' records gives CInt(25 / 50 * 100) = 50.
                        PrgressBar.Value = CInt(RCnt / QryRec.RecordCount * 100)
                        RCnt = RCnt + 1

                        ' Only indices 0 to 15 are reset, which covers the at most ten columns
                        ' this report fills.
                        SList(0) = ""
                        SList(1) = ""
                        SList(2) = ""
                        SList(3) = ""
                        SList(4) = ""
                        SList(5) = ""
                        SList(6) = ""
                        SList(7) = ""
                        SList(8) = ""
                        SList(9) = ""
                        SList(10) = ""
                        SList(11) = ""
                        SList(12) = ""
                        SList(13) = ""
                        SList(14) = ""
                        SList(15) = ""

                        ' PCnt is the next column to fill. It advances by one for every cell,
                        ' including blank ones, so each value lands in its column.
                        PCnt = 0

                        ' A new voucher code or reference code starts a visual group. Later rows
                        ' of the same voucher leave the first four cells blank.
                        If LastVch <> QryRec.Fields("vchcode").Value Or LastRefcode <> QryRec.Fields("refcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = DBEngDate Then
                                SList(PCnt) = DateToString(CDate(QryRec.Fields("dated").Value))
                            Else
                                SList(PCnt) = Format(QryRec.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            PCnt = PCnt + 1
                            If AppGlobals.Comp_CompanyDateType = DBEngDate Then
                                SList(PCnt) = DateToString(CDate(QryRec.Fields("duedate").Value))
                            Else
                                SList(PCnt) = Format(QryRec.Fields("duedate").Value, "dd-MM-yyyy")
                            End If
                            PCnt = PCnt + 1
                            ' A negative voucher code shows the reference number in place of a
                            ' voucher number.
                            If QryRec.Fields("vchcode").Value < 0 Then
                                SList(PCnt) = Trim(QryRec.Fields("refno").Value)
                                PCnt = PCnt + 1
                            Else
                                SList(PCnt) = Trim(QryRec.Fields("vchno").Value)
                                PCnt = PCnt + 1
                            End If
                            ' The voucher type number is turned into its short display name for
                            ' the Type column.
                            SList(PCnt) = MasterService.Vchtype2ShortName(QryRec.Fields("vchtype").Value)
                            PCnt = PCnt + 1
                        Else
                            SList(PCnt) = ""
                            PCnt = PCnt + 1
                            SList(PCnt) = ""
                            PCnt = PCnt + 1
                            SList(PCnt) = ""
                            PCnt = PCnt + 1
                            SList(PCnt) = ""
                            PCnt = PCnt + 1

                        End If

                        ' Stored after the cells are written, so the next record is compared
                        ' against this one.
                        LastVch = QryRec.Fields("vchcode").Value
                        LastRefcode = QryRec.Fields("refcode").Value

                        ' The item name always falls at index 4, because both branches above
                        ' advance PCnt by exactly four.
                        SList(PCnt) = QryRec.Fields("Iname").Value

                        PCnt = PCnt + 1

                        ' When qty1 is NULL, the unit, quantity, price and amount cells stay blank
                        ' from the reset above, and no totals change.
                        If IsDBNull(QryRec.Fields("qty1").Value) = False Then
                            SList(PCnt) = QryRec.Fields("unit").Value
                            PCnt = PCnt + 1

                            ' The sign of qty1 picks the column. A positive value goes to Ord. Qty
                            ' (index 6), a negative value goes to Adj. Qty (index 7) as its
                            ' absolute value, and zero leaves both blank. For example, qty1 = -5
                            ' leaves index 6 blank, puts "5" in index 7 and adds 5 to
                            ' Throw_Total_Footer(7).
                            If QryRec.Fields("qty1").Value > 0 Then
                                SList(PCnt) = ToDoubleRoundmeInGeneral(QryRec.Fields("qty1").Value, 2)
                                ' A blank footer entry is set to 0 first so that CDbl can read it
                                ' before the row's value is added.
                                If Len(Trim(Throw_Total_Footer(PCnt))) = 0 Then
                                    Throw_Total_Footer(PCnt) = 0
                                End If
                                ' Totals are rounded to two places after each addition, so the
                                ' footer holds a running rounded sum per column.
                                Throw_Total_Footer(PCnt) = ToDoubleRoundmeInGeneral(CDbl(Throw_Total_Footer(PCnt)) + CDbl(QryRec.Fields("qty1").Value), 2)
                                PCnt = PCnt + 1
                            Else
                                SList(PCnt) = ""
                                PCnt = PCnt + 1
                            End If
                            If QryRec.Fields("qty1").Value < 0 Then
                                SList(PCnt) = ToDoubleRoundmeInGeneral(QryRec.Fields("qty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(PCnt))) = 0 Then
                                    Throw_Total_Footer(PCnt) = 0
                                End If
                                Throw_Total_Footer(PCnt) = ToDoubleRoundmeInGeneral(CDbl(Throw_Total_Footer(PCnt)) + CDbl(QryRec.Fields("qty1").Value * -1), 2)
                                PCnt = PCnt + 1
                            Else
                                SList(PCnt) = ""
                                PCnt = PCnt + 1
                            End If


                            ' For negative qty1, price is amt / opqty and amount is that price
                            ' times |qty1|. For example, amt 1000, opqty 10 and qty1 -4 give price
                            ' 100 and amount 400. Otherwise price is amt / qty1 and the amount is
                            ' amt itself.
                            If ReportFilters(7) = "Y" Then
                                If QryRec.Fields("qty1").Value < 0 Then
                                    SList(PCnt) = ToDoubleRoundmeInGeneral(QryRec.Fields("amt").Value / QryRec.Fields("opqty").Value, 2)
                                    PCnt = PCnt + 1
                                    SList(PCnt) = ToDoubleRoundmeInGeneral(QryRec.Fields("amt").Value / QryRec.Fields("opqty").Value * (QryRec.Fields("qty1").Value * -1), 2)
                                    If Len(Trim(Throw_Total_Footer(PCnt))) = 0 Then
                                        Throw_Total_Footer(PCnt) = 0
                                    End If
                                    ' Only the Amount column (index 9) is totalled; the Price cell
                                    ' is never added to the footer.
                                    Throw_Total_Footer(PCnt) = ToDoubleRoundmeInGeneral(CDbl(Throw_Total_Footer(PCnt)) + CDbl(QryRec.Fields("amt").Value / QryRec.Fields("opqty").Value * (QryRec.Fields("qty1").Value * -1)), 2)
                                    PCnt = PCnt + 1
                                Else
                                    SList(PCnt) = ToDoubleRoundmeInGeneral(QryRec.Fields("amt").Value / QryRec.Fields("qty1").Value, 2)
                                    PCnt = PCnt + 1
                                    SList(PCnt) = ToDoubleRoundmeInGeneral(QryRec.Fields("amt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(PCnt))) = 0 Then
                                        Throw_Total_Footer(PCnt) = 0
                                    End If
                                    Throw_Total_Footer(PCnt) = ToDoubleRoundmeInGeneral(CDbl(Throw_Total_Footer(PCnt)) + CDbl(QryRec.Fields("amt").Value), 2)
                                    PCnt = PCnt + 1
                                End If
                            End If


                        End If


                        ' The cells are passed in the same order as the columns, so the array
                        ' index is the column position.
                        ListItem = New ListViewItem(SList)
                        ' The tag packs voucher code, series and voucher type as
                        ' "code;series;type;". For adjustment rows, these values come from the
                        ' method=2 voucher found by the subqueries.
                        ListItem.Tag = QryRec.Fields("vchcode").Value & ";" & QryRec.Fields("series").Value & ";" & QryRec.Fields("vchtype").Value & ";"
                        MastList.Items.Add(ListItem)
                        QryRec.MoveNext()

                    End While
                    ' Moves to the next configuration row. Each pass rebuilds and reruns the same
                    ' query, because nothing in it depends on the config row.
                    PRst.MoveNext()
                Loop
            End If
        End If


        ' Applied on both the load and abort paths, so the list always ends in details view with
        ' grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort is left True on both paths, the same value the abort branch sets, and the
        ' progress bar is hidden again.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub

End Class
