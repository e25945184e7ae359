' Builds an on-screen statement of adjustment entries (rectype 23 in vchitemref) for one item,
' party, reference code and inclusive date range, optionally narrowed to one MC code and to chosen
' values of up to five parameters. The parameterconfig row for the item's group sets how many
' parameter columns appear. The unit filter sets whether there is one quantity column or three
' (main, alternate, sub), and an optional amount column follows. One SQL statement with correlated
' subqueries returns, for each grouped voucher row, the voucher's own quantities and the
' range-wide totals used to prorate an amount. Each result row becomes a ListViewItem; its cells
' and the running totals in Throw_Total_Footer share one column index, and AppGlobals.reportAbort
' both stops the row loop and is set again at the end.
Partial Public Class MixReport2
    ''' <summary>
    ''' Has two modes. When RefreshReport is checked and ReportReload is already True, it only
    ''' raises the abort flag and hides the progress bar. Otherwise it rebuilds the list.
    ''' ReportFilters is read by position: 0 party name, 1 item name, 2 MC filter flag "Y", 3 MC
    ''' name, 4 refcode written straight into the SQL, 5 and 6 from and to dates, 7 the master1
    ''' column shown as party name, 8 unit mode ("All", "Main", "Alternate" or "Sub"), 9 amount flag
    ''' "Y", 10 to 14 parameter values.
    ''' </summary>
    Public Sub loadMaterialReceiptNoteStatementParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Configuration object used here only to load the item's group settings.
        Dim ClsMasterConfig As GALRAZO.MasterConfig = MasterSettings
        Dim ReportCounter As Integer
        ' Both conditions must hold. This path sets the same flags the end of the method sets, and
        ' control then drops through to LoopOut1, so the list keeps its current rows and only has
        ' its view settings applied again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar repaints before the
            ' finishing steps.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before building, and passed back through ByRef, so that a later call with
            ' RefreshReport checked takes the abort-only path above.
            ReportReload = True
            Dim AdviceAmt As Double = 0
            Dim BillAmt As Double = 0
            LableHading.Text = "RGP Statement - Adjustment Details with Parameters"
            ' Columns are cleared as well as items because the column set changes with the
            ' parameter count, the unit mode and the amount flag.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item code is found from its name with master type 6, the same lookup the SQL
            ' below repeats. The item's parameter group then decides where the column captions and
            ' the parameter-name lookups come from.
            Dim ParaGrpBy As MasterConfig.udtMasterItemGrp = ClsMasterConfig.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(1), 6)))
            'Load Parameter Description
            Dim sqlstr As String
            ' A default-config group reads the shared configuration row stored under itemgrpcode
            ' -1. Any other group reads the row whose itemgrpcode is the item's parentgrp in
            ' master1.
            If ParaGrpBy.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                sqlstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                sqlstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(1), 6) & ")"
            End If
            Dim rsParaDesc As New ADODB.Recordset
            rsParaDesc = QueryExecutor.RunSqlQueryReturn(sqlstr)
            ' The whole report is built inside this loop, once per configuration row returned.
            ' With no row, no columns or rows are added and control reaches LoopOut1 for the
            ' finishing steps. rsParaDesc is advanced only at the end of the body, so its
            ' numberofparameter also drives the cell loop while rows are filled.
            While rsParaDesc.EOF = False
                'Load Column Headings
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                ' Only counts 1 to 5 add parameter columns. Each caption carries the configured
                ' name in brackets after P1 to P5. The fill loop writes the same number of
                ' parameter cells, which keeps data cells under their captions.
                If rsParaDesc.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1(" & rsParaDesc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsParaDesc.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1(" & rsParaDesc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsParaDesc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsParaDesc.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1(" & rsParaDesc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsParaDesc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsParaDesc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsParaDesc.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1(" & rsParaDesc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsParaDesc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsParaDesc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsParaDesc.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf rsParaDesc.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1(" & rsParaDesc.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & rsParaDesc.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & rsParaDesc.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & rsParaDesc.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & rsParaDesc.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' "All" adds three quantity columns and any other mode adds one. For example, with
                ' two parameters, "All" and amounts on, the indexes are: Date 0, Party Name 1,
                ' Adj. By 2, P1 3, P2 4, quantities 5 to 7, Adj. Amt. 8 and Remarks 9. These
                ' indexes are the J values used when filling rows.
                If ReportFilters(8) = "All" Then
                    MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                End If
                ' Added only when filter 9 is "Y", the same test that decides whether an amount
                ' cell is written for each row.
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)
                'Header Information
                Lbl_Header2.Text = "Unit : " & ReportFilters(8) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(11)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ""
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
                ' The same date-format choice is made again for each row's date cell, so headers
                ' and rows use one style.
                If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                    Lbl_Header5.Text = "From : " & Format2Local(CDate(ReportFilters(5))) & " To : " & Format2Local(CDate(ReportFilters(6)))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                End If
                ' With the MC filter off, the header reads "All MCs" and the query keeps every MC
                ' code, grouping them separately.
                If ReportFilters(2) = "Y" Then
                    Lbl_Header3.Text = "MC Name : " & ReportFilters(3)
                Else
                    Lbl_Header3.Text = "All MCs"
                End If
                'end
                Dim ListArr(40) As String
                Dim LI As ListViewItem
                Dim J As Integer, ParaCode As Integer
                Dim SrchMainItemCode As Long = -1
                Dim SrchParaCode As Long = -1
                Dim ParaGrpByCode As Long
                ' Collects the optional " and paraN = ..." conditions appended to the outer WHERE.
                ' It stays empty when no parameter filter is given, so every parameter combination
                ' is listed.
                Dim SrchPartItem As String = ""
                Dim SrchPartParaCode As Long = -1
                Dim sqlstr1 As String
                ' pname reads the master1 column named by ReportFilters(7) for the party, limited
                ' to mastertype 2. series reads the voucher's seriescode from tran1 and is used
                ' only in the row Tag. Each quantity fragment after this ends with a comma except
                ' the last one, and the amt fragment starts with its own comma, so the select list
                ' stays valid in every unit mode.
                sqlstr1 = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,mccode,partycode,para1,para2,para3,para4,para5,(select " & ReportFilters(7) & " from master1 as m where m.code=vchitemref.partycode and m.mastertype=2) as pname,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,"
                ' With the MC filter on, every subquery and the outer WHERE are pinned to the
                ' chosen MC code. Otherwise the subqueries match ip.mccode to the outer row's
                ' mccode, so each grouped row's sums stay within its own MC code.
                If ReportFilters(2) = "Y" Then
                    If ReportFilters(8) = "All" Then
                        ' Two kinds of sum are built. Fragments that match ip.vchcode to the outer
                        ' voucher, with vchtype<>4 and method=2, sum that voucher's own quantity:
                        ' mqty1, aqty1, sqty1, and in Main and Sub modes qty1. Fragments with
                        ' vchtype=4 and method=1 are not tied to a voucher. They sum over the
                        ' whole date range for the same item, party, refcode, MC code and five
                        ' parameter values.
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as mqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as aqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as sqty1,"
                        ' Range-wide totals of vchtype 4, method 1 rows. Only tmqty1 is later
                        ' used, as the divisor when prorating the amount in "All" mode.
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tmqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as taqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tsqty1"
                    ElseIf ReportFilters(8) = "Main" Then
                        ' Single-unit modes select only qty1 and tqty1 as quantity columns, taken
                        ' from the matching unit column, so the fill code reads the same two
                        ' aliases whatever the unit.
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as qty1,"
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tqty1"
                    ElseIf ReportFilters(8) = "Alternate" Then
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as qty1,"
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tqty1"
                    ElseIf ReportFilters(8) = "Sub" Then
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as qty1,"
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tqty1"
                    End If
                    ' amt is summed with the same filters as the range totals, so amt divided by a
                    ' total quantity gives an amount per unit. It is selected even when the amount
                    ' column is hidden.
                    sqlstr1 = sqlstr1 & ",(select sum(amount) from vchitemref as ip where ip.rectype in(23) and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & " and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as amt"
                    ' Outer rows use the same refcode, rectype 23, inclusive date range, item and
                    ' party as the subqueries. Format2SqlDate builds the date literals for both
                    ' ends.
                    sqlstr1 = sqlstr1 & "  from vchitemref where refcode=" & ReportFilters(4) & " and rectype in(23) and  dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & "  and dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
                    sqlstr1 = sqlstr1 & " and mccode=" & MasterData.MasterName2Code(ReportFilters(3), 11) & ""
                Else
                    If ReportFilters(8) = "All" Then
                        ' Same fragments as the MC-filtered branch, except that the chosen MC code
                        ' is replaced by the outer row's mccode.
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as mqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as aqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as sqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tmqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as taqty1,"
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tsqty1"
                    ElseIf ReportFilters(8) = "Main" Then
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as qty1,"
                        sqlstr1 = sqlstr1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tqty1"
                    ElseIf ReportFilters(8) = "Alternate" Then
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as qty1,"
                        sqlstr1 = sqlstr1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tqty1"
                    ElseIf ReportFilters(8) = "Sub" Then
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.vchcode=vchitemref.vchcode  and ip.mccode=vchitemref.mccode and ip.vchtype<>4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=2) as qty1,"
                        sqlstr1 = sqlstr1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as tqty1"
                    End If
                    sqlstr1 = sqlstr1 & ",(select sum(amount) from vchitemref as ip where ip.rectype in(23) and ip.mccode=vchitemref.mccode and ip.vchtype=4   and ip.refcode=" & ReportFilters(4) & " and ip.itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and ip.partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 and ip.dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & " and ip.dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and ip.method=1) as amt"
                    sqlstr1 = sqlstr1 & "  from vchitemref where refcode=" & ReportFilters(4) & " and rectype in(23) and  dated>=" & Format2SqlDate(CDate(ReportFilters(5))) & "  and dated<=" & Format2SqlDate(CDate(ReportFilters(6))) & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), 6) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), 2) & ""
                End If
                ' Each non-empty parameter filter adds an equality test on its column. The name is
                ' first resolved to a code. A result of 0 means no code was found, and the text is
                ' then matched literally. Otherwise the stored form is the fixed '@#@#@#' prefix
                ' followed by the code, so code 17 for parameter 1 gives para1 = '@#@#@#17'.
                If ParaGrpBy.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                    If ReportFilters(10) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para1 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(11) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para2 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(12) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para3 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(13) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para4 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(14) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para5 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If
                Else
                    ' Non-default groups resolve parameter names within the item's parameter
                    ' group, passed as the fourth argument. The third argument is 0 in every call
                    ' here.
                    ParaGrpByCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(1), 6))
                    If ReportFilters(10) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, ParaGrpByCode)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para1 = '" & ReportFilters(10) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para1 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(11) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, ParaGrpByCode)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para2 = '" & ReportFilters(11) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para2 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(12) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, ParaGrpByCode)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para3 = '" & ReportFilters(12) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para3 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(13) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, ParaGrpByCode)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para4 = '" & ReportFilters(13) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para4 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If

                    If ReportFilters(14) <> "" Then
                        ParaCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, ParaGrpByCode)
                        If ParaCode = 0 Then
                            SrchPartItem = SrchPartItem & " and para5 = '" & ReportFilters(14) & "'"
                        Else
                            SrchPartItem = SrchPartItem & " and para5 = '@#@#@#" & ParaCode & "'"
                        End If
                    End If
                End If
                ' Grouping on every descriptive and parameter column merges repeated vchitemref
                ' lines for the same voucher and parameter values into one report row. Every outer
                ' column the correlated subqueries refer to is in the group list. Rows come out by
                ' date, then voucher code.
                sqlstr1 = sqlstr1 & SrchPartItem & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,mccode,partycode,para1,para2,para3,para4,para5 order by dated,vchcode,vchno,refcode"
                Dim rsTranDet As New ADODB.Recordset
                rsTranDet = QueryExecutor.RunSqlQueryReturn(sqlstr1)
                ' Starts at 1 so the first row already counts toward the progress percentage.
                ReportCounter = 1
                While rsTranDet.EOF = False
                    ' Checked before each row. The jump leaves both loops and goes straight to the
                    ' finishing steps, and rows already added stay in the list.
                    If AppGlobals.reportAbort Then GoTo LoopOut1
                    ' Percentage of rows reached, counting the current row: row 3 of 12 gives 3 /
                    ' 12 * 100 = 25. The Double result is converted to the Integer Value property
                    ' on assignment.
                    PrgressBar.Value = ReportCounter / rsTranDet.RecordCount * 100
                    ReportCounter += 1
                    ' Must restart at 0 for every row. A row whose qty1 is null skips the
                    ' calculation and would otherwise show the previous row's amount.
                    AdviceAmt = 0
                    ' Clears the slots left by the previous row, so any slot not written for this
                    ' row shows as an empty cell.
                    ListArr(0) = ""
                    ListArr(1) = ""
                    ListArr(2) = ""
                    ListArr(3) = ""
                    ListArr(4) = ""
                    ListArr(5) = ""
                    ListArr(6) = ""
                    ListArr(7) = ""
                    ListArr(8) = ""
                    ListArr(9) = ""
                    ListArr(10) = ""
                    ListArr(11) = ""
                    ListArr(12) = ""
                    ListArr(13) = ""
                    ListArr(14) = ""
                    ListArr(15) = ""
                    ' J is the current column index. It advances once per cell, which keeps cell
                    ' positions and Throw_Total_Footer positions matched to the captions added
                    ' above.
                    J = 0
                    If AppGlobals.Comp_CompanyDateType = LocalDateType Then
                        ListArr(J) = Format2Local(CDate(rsTranDet.Fields("dated").Value))
                    Else
                        ListArr(J) = Format(rsTranDet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    J += 1
                    ListArr(J) = rsTranDet.Fields("pname").Value
                    J += 1
                    ' The Adj. By cell is the trimmed voucher number, a slash, then the short name
                    ' of the voucher type.
                    ListArr(J) = Trim(rsTranDet.Fields("vchno").Value) & "/" & MasterData.Vchtype2ShortName(rsTranDet.Fields("vchtype").Value)
                    J += 1
                    ' One cell per configured parameter, read from the result columns para1 to
                    ' paraN. N comes from the current configuration row.
                    For ParaNo As Integer = 1 To rsParaDesc.Fields("numberofparameter").Value
                        ListArr(J) = rsTranDet.Fields("para" & ParaNo).Value
                        J += 1
                    Next
                    ' Quantities are shown with their sign flipped and rounded to 2 places, so an
                    ' mqty1 of -10 shows 10. A blank footer slot is taken as 0 before adding, and
                    ' the running total is rounded after each row. For example, a blank slot
                    ' followed by rows of 10 and 2.5 ends as 12.5.
                    If ReportFilters(8) = "All" Then
                        ListArr(J) = Round(rsTranDet.Fields("mqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = Round(Throw_Total_Footer(J) + CDbl(rsTranDet.Fields("mqty1").Value * (-1)), 2)
                        J += 1
                        ListArr(J) = Round(rsTranDet.Fields("aqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = Round(Throw_Total_Footer(J) + CDbl(rsTranDet.Fields("aqty1").Value * (-1)), 2)
                        J += 1
                        ListArr(J) = Round(rsTranDet.Fields("sqty1").Value * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = Round(Throw_Total_Footer(J) + CDbl(rsTranDet.Fields("sqty1").Value * (-1)), 2)
                        J += 1
                        ' This voucher's amount = range amount / range main quantity * this
                        ' voucher's main quantity. For example, amt 500, tmqty1 50 and mqty1 -10
                        ' give 500 / 50 * -10 = -100. In "All" mode only the main quantity is used
                        ' for this proration.
                        AdviceAmt = CDbl(rsTranDet.Fields("amt").Value / rsTranDet.Fields("tmqty1").Value * rsTranDet.Fields("mqty1").Value)
                    Else
                        ' A null qty1 leaves the quantity cell empty and AdviceAmt at 0, and J
                        ' still advances below, so later cells stay in their columns.
                        If IsDBNull(rsTranDet.Fields("qty1").Value) = False Then
                            ListArr(J) = Round(rsTranDet.Fields("qty1").Value * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = Round(Throw_Total_Footer(J) + CDbl(rsTranDet.Fields("qty1").Value * (-1)), 2)
                            ' Same proration as in "All" mode, using the single-unit aliases: amt
                            ' / tqty1 * qty1.
                            AdviceAmt = CDbl(rsTranDet.Fields("amt").Value / rsTranDet.Fields("tqty1").Value * rsTranDet.Fields("qty1").Value)
                        End If
                        J += 1
                    End If

                    ' The amount is shown and totalled as a positive figure. The -100 from the
                    ' example above becomes 100, and a positive result is used as it is.
                    If ReportFilters(9) = "Y" Then
                        If AdviceAmt < 0 Then
                            ListArr(J) = Round(AdviceAmt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = Round(Throw_Total_Footer(J) + (AdviceAmt * -1), 2)
                            J += 1
                        Else
                            ListArr(J) = Round(AdviceAmt, 2)
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = Round(Throw_Total_Footer(J) + AdviceAmt, 2)
                            J += 1
                        End If
                    End If
                    ' The Remarks cell is written empty for every row, and J moves past it.
                    ListArr(J) = ""
                    J += 1
                    ' The item is built from the whole array. The first element is the row's main
                    ' text and the others fill its sub-items in column order.
                    LI = New ListViewItem(ListArr)
                    ' Tag holds "vchcode;series;vchtype;" with a trailing semicolon, for code that
                    ' reads the selected row back.
                    LI.Tag = rsTranDet.Fields("vchcode").Value & ";" & rsTranDet.Fields("series").Value & ";" & rsTranDet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(LI)
                    rsTranDet.MoveNext()
                End While
                ' Moves to the next configuration row, if any.
                rsParaDesc.MoveNext()
            End While
        End If
' Reached after normal completion, after the abort jump and after the refresh-only path. All three
' apply the same view settings and the same end state.
LoopOut1:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after every column has been added, with the key naming this report.
        GridViewColumnWidth("MaterialReceiptNoteStatementParadet", MastList)
        ' Leaves the abort flag and tmpentercnt True and the progress bar hidden, the same values
        ' the refresh-only path sets.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
