' Builds a report of purchase challan return quantities and amounts in a ListView. It first resets
' the list and labels. It then looks up the parameter configuration for the selected item's group
' and, for each configuration row, adds columns, assembles a SQL UNION ALL of method=1 and
' method=2 voucher-item rows, runs it, and turns each result row into a list item. Running column
' totals build up in Throw_Total_Footer by array slot, and the progress bar follows the rows read.
' Every path out passes through the label A, which hides the progress bar and sets the abort and
' enter flags. QuoteColumnName brackets the item display column chosen by the caller before it
' goes into the SQL.
Imports ADODB
Imports System.Math
Partial Public Class ChallanRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 "Y" to show material centre, 2 material
    ''' centre name, 3 series name, 4 and 5 from and to dates, 6 the item display column, 7 item
    ''' name, 8 "Y" to show price and amount, and 10 to 14 the five parameter filters. Totals are
    ''' written into Throw_Total_Footer by row slot index, so that array must be at least as long as
    ''' the slots filled.
    ''' </summary>
    Public Sub loadPurcReturnChallanParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of result rows read so far, used only to work out the progress
        ' percentage.
        Dim ReportCounter As Long
        ' When the refresh box is ticked and a report has already been loaded, nothing is rebuilt.
        ' The method only runs the exit steps at A and returns, leaving the list as it is.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint after the progress bar is hidden, before the jump to
            ' the exit.
            Application.DoEvents()
            GoTo A
        End If
        ' This is set before any work is done, so a later call with the refresh box ticked takes
        ' the early exit above even if this run ends by abort.
        ReportReload = True
        LableHading.Text = "Pending Purchase Challan Statement Details with Parameters"

        ' Items and columns are both cleared because the column set depends on filters 1 and 8 and
        ' on the parameter configuration, and these can differ between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Receives every header and footer label plus the totals array. It is called here before
        ' any query runs and again before the header labels are filled in.
        ChangeReportLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim IGD As MasterConfig.udtMasterItemGrp
        ' Resolves the item name in filter 7 to a master code using type argument 6, maps that
        ' code to its parent group, and loads that group's settings. Only ParameterConfigType is
        ' used below, to choose between the default and the group-specific parameter setup.
        IGD = aModMasterFunc.LoadItemGrpMaster(aMasterService.MasterCode2ParGrpCode(aMasterService.MasterName2Code(ReportFilters.Item(7), 6)))

        Dim mrs As New ADODB.Recordset
        Dim Str As String
        ' A default-configured group reads the parameterconfig rows stored under itemgrpcode -1;
        ' any other group reads the rows of the item's parent group, found by a subquery on
        ' master1. If no row comes back, the loop below never runs, the list stays empty, and
        ' control falls through to the exit steps.
        If IGD.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
            Str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            Str = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & ")"
        End If
        mrs = aExecuteQuery.RunSqlQueryReturn(Str)
        ' One pass per configuration row. Column creation, query building and row filling all
        ' happen inside it, and the row array and Para are declared afresh on each pass.
        While mrs.EOF = False

            ' The fixed columns come first in this order, matching slots 0 to 4 of the row array
            ' filled later.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' The material centre column is added only when filter 1 is "Y". The same test later
            ' decides whether the query selects mcname and whether a row slot is filled for it.
            If ReportFilters.Item(1) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            ' numberofparameter sets how many parameter columns appear, each captioned with its
            ' configured name. A value of 3 with p1 to p3 set to A, B and C adds P1(A), P2(B) and
            ' P3(C). Any value outside 1 to 5 adds none.
            If mrs.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & mrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf mrs.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & mrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & mrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf mrs.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & mrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & mrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & mrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf mrs.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & mrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & mrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & mrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & mrs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf mrs.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & mrs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & mrs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & mrs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & mrs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & mrs.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' These three columns are added on every pass, whatever the filters.
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' Price and Amount appear only when filter 8 is "Y"; the fill loop tests the same flag
            ' before writing their two slots.
            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            ' The Details view is what makes the added columns show as a table; grid lines and
            ' full-row selection only change how it looks and how rows are selected.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called once all columns are in place, with the report key and the list.
            FillMasterListViewHeader("PurcReturnChallanParadet", MastList)
            Dim PurcReturnChallanParadet() As String
            ' ReDim takes an upper bound, so the array has one more element than there are
            ' columns. The loop that blanks it for each row clears indices 0 to Count-1.
            ReDim PurcReturnChallanParadet(MastList.Columns.Count)
            Dim I As Object
            Dim itm As ListViewItem
            ' newI is the next array slot to fill after the four fixed leading slots. It also
            ' indexes Throw_Total_Footer, so each total lands in the same slot as the value it
            ' sums.
            Dim newI As Integer = 0
            Dim str1 As String
            Dim Para As String
            ' Para gathers parameter clauses built below from filters 10 to 14; it starts empty on
            ' each configuration pass.
            Para = ""
            Dim ParaI As Integer
            ' There are two query shapes. With the material centre shown, the query also selects
            ' mccode and mcname and limits both halves to the chosen centre; without it, those
            ' columns and filters are dropped. Each shape is a UNION ALL of a method=1 half and a
            ' method=2 half over vchitemref rows of the Purchase_Challan_Return record type.
            If ReportFilters.Item(1) = "Y" Then
                ' For each row, correlated subselects fetch the voucher's series from tran1, the
                ' party name, the item text from the column named by filter 6, and the material
                ' centre name. The filter 6 column name goes through QuoteColumnName because it is
                ' placed into the SQL as an identifier.
                str1 = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteColumnName(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' In the method=1 half, opqty is fixed at 0. qty1 is the sum of Mainqty over
                ' method=1, vchtype 4 rows that share this row's reference, item and five
                ' parameters, for the chosen party, centre and item within the dates. ip.itemcode
                ' must match both this row's item and the filter 7 item, so rows for any other
                ' item get a NULL sum.
                str1 = str1 & " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                ' Dates are written into the SQL as FormatDateTime general-date text, and both
                ' bounds are inclusive.
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " )as qty1,"
                ' The unit name is found through the item master's v1 field, which holds the code
                ' of another master1 row.
                str1 = str1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt sums the amount of the same method=1 rows that qty1 sums; the fill loop
                ' later derives price by dividing amt by a quantity.
                str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " ) as amt "
                ' The outer rows of this half are method=1 lines of this record type.
                str1 = str1 & "  from vchitemref where method=1 and rectype in( " & EnumRecType.Purchase_Challan_Return & ")"
                str1 = str1 & " and dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                ' The party is matched by name or by alias among Supplier masters. Single quotes
                ' are doubled so that a name such as A'B becomes the literal 'A''B'.
                str1 = str1 + (" and partycode in (select code from master1 where  mastertype=" & EnumMasterType.Supplier & "  and (" & "name='" & Replace(ReportFilters.Item(0), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(0), "'", "''") & "') ) " & "and mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & "")
                ' Each non-empty filter from 10 to 14 is looked up as a parameter name for its
                ' position, 1 to 5. If the lookup returns NotExists, the typed text itself goes
                ' into the clause. Otherwise the clause uses a fixed marker prefix followed by the
                ' returned code, so code 17 gives para1 = '@#@#@#17'.
                If IGD.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                Else
                    ' For a group-specific configuration, the parent group code of the filter 7
                    ' item is passed to the lookup, so parameter names are resolved within that
                    ' group instead of the default set.
                    Dim ItmGrp As Long = aMasterService.MasterCode2ParGrpCode(aMasterService.MasterName2Code(ReportFilters.Item(7), 6))
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                End If
                ' The literal "--All Series--" leaves the query unrestricted. Any other name is
                ' resolved to a series code and limits rows to vouchers whose tran1 series
                ' matches.
                If ReportFilters.Item(3) = "--All Series--" Then
                    str1 = str1 & ""
                Else
                    str1 = str1 + (" and vchcode in(select vchcode from tran1 where tran1.seriescode = " & aMasterService.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  ")
                End If
                ' Grouping on every key column collapses repeated lines of the same voucher,
                ' reference, item, centre and parameter set into one output row before the union.
                str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v"
                ' UNION ALL keeps rows from both halves even when they coincide. Both halves
                ' select the same columns in the same order, as the union requires.
                str1 = str1 & " union all "

                str1 = str1 & " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteColumnName(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' In the method=2 half, opqty carries the method=1, vchtype 4 total for the same
                ' reference, item and parameters. qty1 sums method=2 Mainqty for the same
                ' reference, item and parameters, limited to this same voucher. For rows with a
                ' negative qty1, the fill loop divides amt by this opqty.
                str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " )as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " ) as qty1,"
                str1 = str1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " ) as amt "
                ' The outer rows of this half are method=2 lines.
                str1 = str1 & "  from vchitemref where method=2 and rectype in( " & EnumRecType.Purchase_Challan_Return & ") "
                ' Only in this half are the outer date bounds passed through ChangeDateFormatToAD
                ' when the company uses the AD date type; every other date bound is written from
                ' the raw filter values.
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                    str1 = str1 & " and dated>=" & FormatDateTime(ChangeDateFormatToAD(ReportFilters.Item(4)), 0) & " and dated<=" & FormatDateTime(ChangeDateFormatToAD(ReportFilters.Item(5)), 0) & ""
                Else
                    str1 = str1 & " and dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                End If
                str1 = str1 + (" and partycode in (select code from master1 where  mastertype=" & EnumMasterType.Supplier & "  and (" & "name='" & Replace(ReportFilters.Item(0), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(0), "'", "''") & "') ) " & "and mccode=" & aMasterService.MasterName2Code(ReportFilters.Item(2), 11) & "")
                ' Builds the same clauses as in the first half and appends them to the same Para
                ' string.
                If IGD.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                Else
                    Dim ItmGrp As Long = aMasterService.MasterCode2ParGrpCode(aMasterService.MasterName2Code(ReportFilters.Item(7), 6))
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                End If
                If ReportFilters.Item(3) = "--All Series--" Then
                    str1 = str1 & ""
                Else
                    str1 = str1 + (" and vchcode in(select vchcode from tran1 where tran1.seriescode = " & aMasterService.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  ")
                End If
                ' The ORDER BY after the last derived table applies to the whole union, sorting by
                ' date, voucher number and reference.
                str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"
            Else
                ' Without the material centre, the select list leaves out mccode and mcname, and
                ' neither the subqueries nor the outer filters test a centre code.
                str1 = "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteColumnName(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                str1 = str1 & " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " )as qty1,"
                str1 = str1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " ) as amt "
                str1 = str1 & "  from vchitemref where method=1 and rectype in( " & EnumRecType.Purchase_Challan_Return & ") "
                str1 = str1 & " and dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 + (" and partycode in (select code from master1 where  mastertype=" & EnumMasterType.Supplier & "  and (" & "name='" & Replace(ReportFilters.Item(0), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(0), "'", "''") & "') )")
                ' Parameter clauses are built exactly as in the material-centre shape.
                If IGD.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                Else
                    Dim ItmGrp As Long = aMasterService.MasterCode2ParGrpCode(aMasterService.MasterName2Code(ReportFilters.Item(7), 6))
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                End If
                If ReportFilters.Item(3) = "--All Series--" Then
                    str1 = str1 & ""
                Else
                    str1 = str1 + (" and vchcode in(select vchcode from tran1 where tran1.seriescode = " & aMasterService.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  ")
                End If
                ' mccode is left out of this group by because this shape does not select it.
                str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v"
                str1 = str1 & " union all "
                ' The second half of the no-centre shape; it mirrors the method=2 half above
                ' without the centre conditions.
                str1 = str1 & " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuoteColumnName(ReportFilters.Item(6)) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " )as opqty,(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " ) as qty1,"
                str1 = str1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & EnumRecType.Purchase_Challan_Return & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & aMasterService.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & aMasterService.MasterName2Code(ReportFilters.Item(7), 6) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                str1 = str1 & " and ip.dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and ip.dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 & " ) as amt "
                str1 = str1 & "  from vchitemref where method=2 and rectype in( " & EnumRecType.Purchase_Challan_Return & ") "
                ' Here the outer date bounds use the raw filter values whatever the company date
                ' type.
                str1 = str1 & " and dated>=" & FormatDateTime(ReportFilters.Item(4), 0) & " and dated<=" & FormatDateTime(ReportFilters.Item(5), 0) & ""
                str1 = str1 + (" and partycode in (select code from master1 where  mastertype=" & EnumMasterType.Supplier & "  and (" & "name='" & Replace(ReportFilters.Item(0), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(0), "'", "''") & "') )")
                If IGD.ParameterConfigType = MasterConfig.EnumGrpCategory.DefaultConfig Then
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                Else
                    Dim ItmGrp As Long = aMasterService.MasterCode2ParGrpCode(aMasterService.MasterName2Code(ReportFilters.Item(7), 6))
                    If ReportFilters.Item(10) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(10), 1, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            Para = Para & " and para1 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(11) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(11), 2, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            Para = Para & " and para2 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(12) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(12), 3, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            Para = Para & " and para3 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(13) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(13), 4, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            Para = Para & " and para4 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                    If ReportFilters.Item(14) <> "" Then
                        ParaI = aMasterService.MasterParaName2Code(ReportFilters.Item(14), 5, 0, ItmGrp)
                        If ParaI = EnumMasterSeriesCode.NotExists Then
                            Para = Para & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            Para = Para & " and para5 = '@#@#@#" & ParaI & "'"
                        End If
                    End If
                End If
                If ReportFilters.Item(3) = "--All Series--" Then
                    str1 = str1 & ""
                Else
                    str1 = str1 + (" and vchcode in(select vchcode from tran1 where tran1.seriescode = " & aMasterService.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  ")
                End If
                ' Gives the combined result of this shape the same ordering as the other shape.
                str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"
            End If
            ' Labels are reset again; headers 2 to 5 are then overwritten with the chosen party,
            ' item, series, parameter names and period.
            ChangeReportLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(7)
            ' Each parameter filter is passed through MasterParameterCode2Name for display.
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3) & ", Para1:" & aMasterService.MasterParameterCode2Name(ReportFilters.Item(10)) & ", Para2:" & aMasterService.MasterParameterCode2Name(ReportFilters.Item(11)) & ", Para3:" & aMasterService.MasterParameterCode2Name(ReportFilters.Item(12)) & ", Para4:" & aMasterService.MasterParameterCode2Name(ReportFilters.Item(13)) & ", Para5:" & aMasterService.MasterParameterCode2Name(ReportFilters.Item(14)) & ""
            ' With the AD date type the period is shown through ChangeDateFormat; otherwise the
            ' dates are parsed with CDate and printed as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                Lbl_Header5.Text = "From : " & ChangeDateFormat(ReportFilters.Item(4)) & " To : " & ChangeDateFormat(ReportFilters.Item(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
            End If
            Dim trs As New ADODB.Recordset
            ' The assembled query runs once per configuration pass, and its rows arrive already
            ' sorted by date, voucher number and reference.
            trs = aExecuteQuery.RunSqlQueryReturn(str1)
            ReportCounter = 1
            While trs.EOF = False
                ' Abort is checked before each row. This method only ever sets reportAbort to
                ' True, so a caller must clear it before calling; otherwise the loop stops at the
                ' first row.
                If AppGlobals.reportAbort = True Then GoTo A
                ' Shows the percentage of rows read: with 4 rows the bar goes to 25, 50, 75 and
                ' 100. The value relies on RecordCount giving the true number of rows.
                PrgressBar.Value = (ReportCounter / trs.RecordCount) * 100
                ReportCounter += 1

                ' Every slot is blanked so that values from the previous row never carry over into
                ' slots this row leaves empty.
                For I = 0 To MastList.Columns.Count - 1
                    PurcReturnChallanParadet(I) = ""
                Next
                ' Slot 0 is the voucher date, shown in AD form through ChangeDateFormat or as
                ' dd-MM-yyyy.
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                    PurcReturnChallanParadet(0) = ChangeDateFormat(trs.Fields("dated").Value)
                Else
                    PurcReturnChallanParadet(0) = Format(trs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                PurcReturnChallanParadet(1) = Trim(trs.Fields("vchno").Value)
                ' Slot 2 shows the short name of the numeric voucher type.
                PurcReturnChallanParadet(2) = aMasterService.Vchtype2ShortName(trs.Fields("vchtype").Value)
                PurcReturnChallanParadet(3) = trs.Fields("pname").Value
                ' The item text always goes into slot 4, after which newI points at slot 5.
                newI = 4
                PurcReturnChallanParadet(newI) = trs.Fields("Iname").Value
                newI = newI + 1
                ' The material centre takes the next slot only when filter 1 is "Y", which is also
                ' the only case in which the query selects mcname. A NULL centre shows as blank.
                If ReportFilters.Item(1) = "Y" Then
                    If IsDBNull(trs.Fields("mcname").Value) Then
                        PurcReturnChallanParadet(newI) = ""
                        newI = newI + 1
                    Else
                        PurcReturnChallanParadet(newI) = trs.Fields("mcname").Value
                        newI = newI + 1
                    End If
                End If

                ' qty1 fills two consecutive slots. A value of 0 or more goes into the first and
                ' adds to that slot's total; a negative value goes into the second as its
                ' magnitude. For qty1 = -3 the first slot is blank and the second shows 3.00. A
                ' NULL qty1 leaves both slots blank and adds nothing.
                If IsDBNull(trs.Fields("qty1").Value) = False Then
                    If trs.Fields("qty1").Value >= 0 Then
                        PurcReturnChallanParadet(newI) = FormatNumber(trs.Fields("qty1").Value, 2)
                        ' A blank footer slot is seeded with 0 because CDbl raises an error on an
                        ' empty string.
                        If Len(Trim(Throw_Total_Footer(newI))) = 0 Then
                            Throw_Total_Footer(newI) = 0
                        End If
                        ' Totals are kept as two-decimal FormatNumber text and parsed back by CDbl
                        ' on the next addition, so a total of 12.50 plus a qty1 of 2 becomes
                        ' 14.50.
                        Throw_Total_Footer(newI) = FormatNumber(CDbl(Throw_Total_Footer(newI)) + CDbl(trs.Fields("qty1").Value), 2)
                        newI = newI + 1
                    Else
                        PurcReturnChallanParadet(newI) = ""
                        newI = newI + 1
                    End If
                    If trs.Fields("qty1").Value < 0 Then
                        PurcReturnChallanParadet(newI) = FormatNumber(trs.Fields("qty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(newI))) = 0 Then
                            Throw_Total_Footer(newI) = 0
                        End If

                        Throw_Total_Footer(newI) = FormatNumber(CDbl(Throw_Total_Footer(newI)) + CDbl(trs.Fields("qty1").Value * -1), 2)
                        newI = newI + 1
                    Else
                        PurcReturnChallanParadet(newI) = ""
                        newI = newI + 1
                    End If
                Else
                    PurcReturnChallanParadet(newI) = ""

                    newI = newI + 1
                    PurcReturnChallanParadet(newI) = ""

                    newI = newI + 1
                End If
                ' The unit name takes the slot right after the two quantity slots.
                PurcReturnChallanParadet(newI) = trs.Fields("unit").Value
                newI = newI + 1
                ' Price and amount depend on the sign of qty1. If it is negative, price is amt
                ' over opqty and amount is that price times the magnitude of qty1: amt 500, opqty
                ' 10 and qty1 -4 give 50.00 and 200.00. Otherwise price is amt over qty1 and
                ' amount is amt itself: amt 300 and qty1 6 give 50.00 and 300.00. Only the amount
                ' slot adds to the footer totals.
                If ReportFilters.Item(8) = "Y" Then
                    If trs.Fields("qty1").Value < 0 Then
                        PurcReturnChallanParadet(newI) = FormatNumber((trs.Fields("amt").Value / trs.Fields("opqty").Value), 2)
                        newI = newI + 1
                        PurcReturnChallanParadet(newI) = FormatNumber(((trs.Fields("amt").Value / trs.Fields("opqty").Value) * trs.Fields("qty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(newI))) = 0 Then
                            Throw_Total_Footer(newI) = 0
                        End If
                        Throw_Total_Footer(newI) = FormatNumber(CDbl(Throw_Total_Footer(newI)) + CDbl(((trs.Fields("amt").Value / trs.Fields("opqty").Value) * trs.Fields("qty1").Value * -1)), 2)
                        newI = newI + 1
                    Else
                        PurcReturnChallanParadet(newI) = FormatNumber((trs.Fields("amt").Value / trs.Fields("qty1").Value), 2)
                        newI = newI + 1
                        PurcReturnChallanParadet(newI) = FormatNumber((trs.Fields("amt").Value), 2)
                        If Len(Trim(Throw_Total_Footer(newI))) = 0 Then
                            Throw_Total_Footer(newI) = 0
                        End If
                        Throw_Total_Footer(newI) = FormatNumber(CDbl(Throw_Total_Footer(newI)) + CDbl((trs.Fields("amt").Value)), 2)
                        newI = newI + 1
                    End If


                End If
                ' ListViewItem takes the first array element as the item text and the rest as
                ' subitems, so slot order is column order.
                itm = New ListViewItem(PurcReturnChallanParadet)
                ' The Tag holds the voucher code, series and voucher type, each followed by a
                ' semicolon; vchcode 105, series 3 and vchtype 4 give "105;3;4;".
                itm.Tag = trs.Fields("Vchcode").Value & ";" & trs.Fields("series").Value & ";" & trs.Fields("vchtype").Value & ";"

                MastList.Items.Add(itm)
                ' Moves to the next result row; once the result set is used up, the outer loop
                ' moves to the next configuration row.
                trs.MoveNext()
            End While
            mrs.MoveNext()
        End While
' The shared exit for the refresh skip, an abort and normal completion. All three leave both flags
' True and the progress bar hidden.
A:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps a column name in brackets for use as an SQL identifier, doubling any closing bracket
    ''' so it cannot end the bracketed name early: a]b becomes [a]]b]. The argument is converted
    ''' with CStr first, so a value that is not a string is quoted in its string form.
    ''' </summary>
    Private Function QuoteColumnName(ByVal ColumnName As Object) As String
        Return "[" & Replace(CStr(ColumnName), "]", "]]") & "]"
    End Function

End Class
