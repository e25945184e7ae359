' Fills a ListView with a pending purchase challan statement for one item, party and date range.
' Each row's quantity is split into challan and adjustment columns, and material centre, parameter
' and price columns are added when the filters ask for them. The method first reads the parameter
' configuration for the item's group and builds the column set from it. It then composes one SQL
' text that unions method 1 rows with method 2 rows from vchitemref, runs it, and writes each
' record into the list while adding numeric cells into Throw_Total_Footer by column index. The
' shared flags tmpentercnt and reportAbort are set on both exits, and reportAbort also stops the
' row loop early.
Imports Microsoft.VisualBasic
Imports System.Math

Partial Public Class MixReport2
    'Pending Purchase Challan Details Statement with Parameters
    Sub loadPurcChallanParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The master service turns the names held in ReportFilters into the numeric codes that are
        ' written into the SQL text, and turns codes back into display names for the header
        ' labels.
        Dim objMasterServices As GALRAZO.MasterService = MasterData
        ' Counts rows read so far for the progress bar. It starts at 1, so the first record
        ' already moves the bar and the last record brings it to exactly 100.
        Dim tmpEnteredRecordCount As Integer
        Dim I As Object
        ' T is the running column index while a record is written. It must advance exactly once
        ' per column so that cells and footer totals line up with the headers added for this pass.
        Dim T As Integer
        Dim List1 As ListViewItem
        ' With RefreshReport checked, the report is built only when ReportReload is False. Because
        ' that call sets ReportReload to True, a later call with the box still checked leaves the
        ' list untouched and only runs the exit steps. ReportReload is ByRef, so it is the
        ' caller's flag that changes.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : GoTo End_Cmd
        Else : ReportReload = True
        End If
        LableHading.Text = "Pending Purchase Challan Statement Details with Parameters"
        ' Both items and columns are cleared because the column set depends on the material centre
        ' flag, the parameter count and the price flag, and it is rebuilt below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Blanks the extra header and footer labels and the totals array before anything else is
        ' built. The same call is made again inside the loop before records are read.
        Call Report_Footer_Array_Blank(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The item named in ReportFilters.Item(7) is resolved with type 6, and its parent group
        ' code is taken. That group's settings decide which configuration row is read and whether
        ' parameter names are looked up within a group.
        Dim ItemMasterGroup As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(objMasterServices.MasterCode2ParGrpCode(objMasterServices.MasterName2Code(ReportFilters.Item(7), 6)))
        Dim StrSql As String
        ' With ParameterConfigType 0, the configuration query asks for itemgrpcode -1, so the row
        ' comes from the configuration stored under that code. Otherwise it uses the configuration
        ' of the item's parent group, found through master1.
        If ItemMasterGroup.ParameterConfigType = 0 Then
            StrSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
        Else
            StrSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & ")"
        End If
        ' ParaMstRst holds the configuration rows. numberofparameter decides how many P columns
        ' are added and how many para fields are copied per record, and p1 to p5 supply the column
        ' captions.
        Dim ParaMstRst As New ADODB.Recordset
        ParaMstRst = QueryExecutor.RunSqlQueryReturn(StrSql, 1)
        ' Each configuration row gets one pass that adds columns, composes and runs the statement,
        ' and writes rows. If the configuration query returns nothing, the body never runs and the
        ' list stays empty with no columns.
        Do While Not ParaMstRst.EOF
            ' The leading columns are fixed. Their order matches ArrLst indexes 0 to 4 used when a
            ' record is written: date, voucher number, voucher type, party, item.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            ' ReportFilters.Item(1) = "Y" adds the material centre column. The same flag selects
            ' the SQL variant that returns mccode and mcname and restricts by material centre, so
            ' column layout and query stay in step.
            If ReportFilters.Item(1) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            ' Counts from 1 to 5 add that many P columns, each captioned with the matching p field
            ' in brackets. For example, a count of 2 with p1 "Size" gives "P1(Size)" and
            ' "P2(...)". Any other count adds no P column here.
            If ParaMstRst.Fields("numberofparameter").Value = 1 Then
                MastList.Columns.Add("P1(" & ParaMstRst.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaMstRst.Fields("numberofparameter").Value = 2 Then
                MastList.Columns.Add("P1(" & ParaMstRst.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaMstRst.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaMstRst.Fields("numberofparameter").Value = 3 Then
                MastList.Columns.Add("P1(" & ParaMstRst.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaMstRst.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaMstRst.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaMstRst.Fields("numberofparameter").Value = 4 Then
                MastList.Columns.Add("P1(" & ParaMstRst.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaMstRst.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaMstRst.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaMstRst.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaMstRst.Fields("numberofparameter").Value = 5 Then
                MastList.Columns.Add("P1(" & ParaMstRst.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaMstRst.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaMstRst.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaMstRst.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & ParaMstRst.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
            End If
            ' Non-negative qty1 is shown under Challan Qty. A negative qty1 is shown, sign
            ' removed, under Adj. Qty. The row loop fills exactly these two cells for every
            ' record, in this order.
            MastList.Columns.Add("Challan Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adj. Qty. ", 100, HorizontalAlignment.Right)
            ' Unit is the name of the master that the item's v1 field points to. It is written
            ' right after the two quantity cells.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' ReportFilters.Item(8) = "Y" adds Price and Amount as the last two columns. The row
            ' loop tests the same flag, so the cells are filled only when these columns exist.
            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Details view is needed for the columns to show, and full row selection lets a click
            ' anywhere on a row select it with its Tag.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' A VB array declared with the column count as its upper bound has Count + 1 slots, so
            ' every column index fits. For example, material centre on, three parameters and
            ' prices on gives 5 + 1 + 3 + 3 + 2 = 14 columns, and indexes 0 to 14.
            Dim ArrLst(MastList.Columns.Count) As String
            T = 0
            ' ParaStrSql collects the parameter conditions for this pass. It is reset for each
            ' configuration row, but not between the two halves of the union built below.
            Dim ParaStrSql As String = ""
            If ReportFilters.Item(1) = "Y" Then
                ' First half of the union, material centre variant: method 1, rectype 25 rows for
                ' the reference code in ReportFilters.Item(9). opqty is fixed at 0 here. The item
                ' name is read from the master1 column named by ReportFilters.Item(6), so that
                ' filter must hold a column name.
                StrSql = "select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' qty1 for a method 1 row is the total Mainqty of vchtype 4, method 1 rows sharing
                ' the row's item, reference code and all five parameter values. It is further
                ' limited to the party from Item(0), the material centre from Item(2) and the item
                ' from Item(7), each resolved to a code.
                StrSql = StrSql & " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                ' funChangeDateFromat writes each filter date in the form used inside the SQL, and
                ' both ends of the range are inclusive. The same bounds are repeated in every
                ' subquery, so totals never reach outside the period.
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " )as qty1,"
                ' Unit is taken by a nested lookup: the item's v1 field gives a master code, and
                ' that master's name is returned.
                StrSql = StrSql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt sums amount under the same conditions as qty1. For method 1 rows the row
                ' loop can therefore derive a unit price as amt divided by qty1.
                StrSql = StrSql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " ) as amt "
                ' CLng raises an error when ReportFilters.Item(9) is not numeric, so a bad
                ' reference code stops the method before any report query runs.
                StrSql = StrSql & "  from vchitemref where method=1 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & ""
                ' The outer row dates use the same inclusive range as the subqueries.
                StrSql = StrSql & " and dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5)))
                ' The party is matched by name or alias, with each single quote doubled so the
                ' text stays inside its SQL string literal. The row's mccode must also equal the
                ' resolved material centre code.
                StrSql = StrSql & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') ) and mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & ""
                ' ParameterConfigType 0 resolves parameter names with no group scope, matching the
                ' configuration read with itemgrpcode -1.
                If ItemMasterGroup.ParameterConfigType = 0 Then
                    Dim Para1MastCode As Integer
                    ' Each non-empty filter from Item(10) to Item(14) adds an equality on para1 to
                    ' para5. When the lookup returns 0, the typed text is compared as it stands.
                    ' Otherwise the stored form is the marker '@#@#@#' followed by the code: a
                    ' lookup result of 17 gives para1 = '@#@#@#17'.
                    If Not ReportFilters.Item(10) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    ' Same rule for para2 using Item(11) and parameter number 2. Para1MastCode is
                    ' reused for each parameter, and each lookup overwrites it before it is read.
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    ' Same rule for para3 with Item(12). An empty filter adds no condition, so
                    ' that parameter is left unrestricted.
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    ' Same rule for para4 with Item(13).
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    ' Same rule for para5 with Item(14). After this block, ParaStrSql holds up to
                    ' five AND conditions, in parameter order.
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                Else
                    Dim Para1MastCode As Integer
                    ' With group-based configuration, the item's parent group code is passed as
                    ' the fourth argument so name lookups are scoped to that group. The third
                    ' argument is left to its default.
                    Dim ParP1MastCode As Long = objMasterServices.MasterCode2ParGrpCode(objMasterServices.MasterName2Code(ReportFilters.Item(7), 6))
                    If Not ReportFilters.Item(10) = "" Then
                        ' As in the ungrouped branch, a result of 0 falls back to comparing the
                        ' filter text, and a nonzero code is compared in its marker form.
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                End If
                ' "--All Series--" adds nothing. Any other series name limits vchcode to tran1
                ' vouchers whose seriescode is the code resolved for that name.
                If ReportFilters.Item(3) = "--All Series--" Then
                    StrSql = StrSql & ""
                Else
                    StrSql = StrSql & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & objMasterServices.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
                End If

                ' Parameter conditions come after the series condition and before GROUP BY.
                ' Grouping by every selected key column gives one row per distinct voucher, item,
                ' material centre, party and parameter set, and the derived table is aliased v so
                ' the halves can be joined with UNION ALL.
                StrSql = StrSql & ParaStrSql & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v"
                ' UNION ALL keeps every row from both halves without removing duplicates. Both
                ' halves must select the same columns in the same order, which is why the first
                ' half supplies a literal 0 for opqty.
                StrSql = StrSql & " union all "
                ' Second half, material centre variant: the same select list as the first half,
                ' but over method 2 rows.
                StrSql = StrSql & " select * from(select dated,refcode,refno,duedate,itemcode,mccode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11)as mcname,"
                ' Here opqty is the method 1 total that qty1 was in the first half. It gives the
                ' row loop a divisor for the price of rows whose qty1 is negative.
                StrSql = StrSql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " )as opqty,"
                ' qty1 here sums method 2 Mainqty for the same voucher, because ip.vchcode must
                ' equal the row's vchcode. There is no vchtype 4 condition, so each method 2
                ' voucher shows its own quantity.
                StrSql = StrSql & "(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " ) as qty1,"
                StrSql = StrSql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                ' amt still sums method 1 amounts, so it pairs with opqty when a price is computed
                ' for these rows.
                StrSql = StrSql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " ) as amt "
                ' The outer rows of this half are method 2, rectype 25, for the same reference
                ' code as the first half.
                StrSql = StrSql & "  from vchitemref where method=2 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & " "

                ' For the ADBS company date type, the bounds pass through ADBSDateConversion,
                ' which returns its argument unchanged. Both branches therefore give the same
                ' bounds.
                If Comp_CompanyDateType = CompDateType_ADBS Then
                    StrSql = StrSql & " and dated>=" & funChangeDateFromat(ADBSDateConversion(ReportFilters.Item(4))) & " and dated<=" & funChangeDateFromat(ADBSDateConversion(ReportFilters.Item(5))) & ""
                Else
                    StrSql = StrSql & " and dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & ""
                End If

                ' Same party name-or-alias match and material centre equality as the first half.
                StrSql = StrSql & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') ) and mccode=" & objMasterServices.MasterName2Code(ReportFilters.Item(2), 11) & ""

                ' ParaStrSql still holds the first half's conditions, and those built here are
                ' added after them, so each condition appears twice in this half. Repeated
                ' identical AND conditions select the same rows.
                If ItemMasterGroup.ParameterConfigType = 0 Then
                    Dim Para1MastCode As Integer
                    If Not ReportFilters.Item(10) = "" Then
                        ' Lookup and marker rule as before, para1 against Item(10).
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                Else
                    Dim Para1MastCode As Integer
                    ' The parent group code is looked up again for this half. It gives the same
                    ' value because the item filter has not changed.
                    Dim ParP1MastCode As Long = objMasterServices.MasterCode2ParGrpCode(objMasterServices.MasterName2Code(ReportFilters.Item(7), 6))
                    If Not ReportFilters.Item(10) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                End If
                ' The series restriction is applied to this half on its own. Each derived table
                ' filters before the union, not after it.
                If ReportFilters.Item(3) = "--All Series--" Then
                    StrSql = StrSql & ""
                Else
                    StrSql = StrSql & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & objMasterServices.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
                End If
                ' ORDER BY comes after the second derived table and sorts the whole union by date,
                ' then voucher number, then reference code.
                StrSql = StrSql & ParaStrSql & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,mccode,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"
            Else
                ' Variant without material centre: mccode and mcname are not selected, and none of
                ' the subqueries or outer conditions restrict by material centre. Otherwise it
                ' follows the first variant clause for clause.
                StrSql = "select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                ' qty1 here totals vchtype 4, method 1 Mainqty across all material centres for the
                ' party, item and parameter values.
                StrSql = StrSql & " 0 as opqty,(select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " )as qty1,"
                StrSql = StrSql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                StrSql = StrSql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1  and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " ) as amt "
                StrSql = StrSql & "  from vchitemref where method=1 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & " "
                StrSql = StrSql & " and dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5)))
                ' Only the party is restricted here. There is no mccode condition, since this
                ' variant ignores material centre.
                StrSql = StrSql & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                ' Parameter conditions are built with the same rules and the same scoping choice
                ' as in the material centre variant.
                If ItemMasterGroup.ParameterConfigType = 0 Then
                    Dim Para1MastCode As Integer
                    If Not ReportFilters.Item(10) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                Else
                    Dim Para1MastCode As Integer
                    Dim ParP1MastCode As Long = objMasterServices.MasterCode2ParGrpCode(objMasterServices.MasterName2Code(ReportFilters.Item(7), 6))
                    If Not ReportFilters.Item(10) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                End If

                ' The series condition is added the same way as in the other variant.
                If ReportFilters.Item(3) = "--All Series--" Then
                    StrSql = StrSql & ""
                Else
                    StrSql = StrSql & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & objMasterServices.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
                End If
                ' GROUP BY leaves out mccode because this variant does not select it. A column in
                ' the list that is missing from the grouping would make the statement fail.
                StrSql = StrSql & ParaStrSql & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v"
                StrSql = StrSql & " union all "
                ' Second half without material centre. opqty and qty1 swap roles exactly as in the
                ' other variant.
                StrSql = StrSql & " select * from(select dated,refcode,refno,duedate,itemcode,partycode,vchno,vchcode,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select " & ReportFilters.Item(6) & " from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6)as Iname,"
                StrSql = StrSql & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0 and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " )as opqty,"
                ' Method 2 quantity for the same voucher, summed across material centres.
                StrSql = StrSql & "(select sum(Mainqty) from vchitemref as ip where ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0    and ip.refcode=vchitemref.refcode and ip.method=2 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & " and ip.vchcode=vchitemref.vchcode and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " ) as qty1,"
                StrSql = StrSql & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
                StrSql = StrSql & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(4) and ip.rectype in( " & 25 & ") and ip.itemcode=vchitemref.itemcode and ip.vchtype<>0   and ip.refcode=vchitemref.refcode and ip.method=1 and ip.partycode=" & objMasterServices.MasterName2Code(ReportFilters.Item(0), 2) & " and ip.itemcode=" & objMasterServices.MasterName2Code(ReportFilters.Item(7), 6) & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 "
                StrSql = StrSql & " and ip.dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and ip.dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5))) & " ) as amt "
                StrSql = StrSql & "  from vchitemref where method=2 and rectype in( " & 25 & ") and refcode = " & CLng(ReportFilters.Item(9)) & " "
                ' These bounds use CDate directly, with no branch on the company date type.
                StrSql = StrSql & " and dated>=" & funChangeDateFromat(CDate(ReportFilters.Item(4))) & " and dated<=" & funChangeDateFromat(CDate(ReportFilters.Item(5)))
                StrSql = StrSql & " and partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
                ' ParaStrSql again carries the first half's conditions into this half, so each
                ' parameter condition repeats, with the same rows as a result.
                If ItemMasterGroup.ParameterConfigType = 0 Then
                    Dim Para1MastCode As Integer
                    If Not ReportFilters.Item(10) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                Else
                    Dim Para1MastCode As Integer
                    Dim ParP1MastCode As Long = objMasterServices.MasterCode2ParGrpCode(objMasterServices.MasterName2Code(ReportFilters.Item(7), 6))
                    If Not ReportFilters.Item(10) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(10), 1, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para1 = '" & ReportFilters.Item(10) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para1 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(11) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(11), 2, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para2 = '" & ReportFilters.Item(11) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para2 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(12) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(12), 3, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para3 = '" & ReportFilters.Item(12) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para3 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(13) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(13), 4, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para4 = '" & ReportFilters.Item(13) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para4 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                    If Not ReportFilters.Item(14) = "" Then
                        Para1MastCode = objMasterServices.MasterParaName2Code(ReportFilters.Item(14), 5, , ParP1MastCode)
                        If Para1MastCode = 0 Then
                            ParaStrSql = ParaStrSql & " and para5 = '" & ReportFilters.Item(14) & "'"
                        Else
                            ParaStrSql = ParaStrSql & " and para5 = '@#@#@#" & Para1MastCode & "'"
                        End If
                    End If
                End If

                If ReportFilters.Item(3) = "--All Series--" Then
                    StrSql = StrSql & ""
                Else
                    StrSql = StrSql & " and vchcode in(select vchcode from tran1 where tran1.seriescode = " & objMasterServices.MasterSeriesName2Code(ReportFilters.Item(3), 11) & ")  "
                End If
                ' The final ORDER BY sorts the whole union, as in the other variant.
                StrSql = StrSql & ParaStrSql & " group by itemcode,refcode,refno,vchcode,vchno,duedate,dated,vchtype,para1,para2,para3,para4,para5,partycode) as v order by dated,vchno,refcode"
            End If
            ' Blanking the totals here, just before records are read, keeps each configuration
            ' pass's footer sums from starting with values left in the array.
            Call Report_Footer_Array_Blank(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Header labels repeat the filters in use: account, item, series and parameters, then
            ' the period.
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)
            Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(7)
            ' Each parameter filter is passed through MasterParameterCode2Name for display. An
            ' empty filter still gets its "ParaN:" caption in the label.
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(3) & ", Para1:" & objMasterServices.MasterParameterCode2Name(ReportFilters.Item(10)) & ", Para2:" & objMasterServices.MasterParameterCode2Name(ReportFilters.Item(11)) & ", Para3:" & objMasterServices.MasterParameterCode2Name(ReportFilters.Item(12)) & ", Para4:" & objMasterServices.MasterParameterCode2Name(ReportFilters.Item(13)) & ", Para5:" & objMasterServices.MasterParameterCode2Name(ReportFilters.Item(14)) & ""
            ' The period is shown in ADBS form for that company date type, and as dd-MM-yyyy
            ' otherwise.
            If Comp_CompanyDateType = CompDateType_ADBS Then
                Lbl_Header5.Text = "From : " & funConvertADBSDate(ReportFilters.Item(4)) & " To : " & funConvertADBSDate(ReportFilters.Item(5))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
            End If
            Dim StockMst As New ADODB.Recordset
            ' Runs the composed statement. RecordCount from this recordset sets the scale of the
            ' progress bar below.
            StockMst = QueryExecutor.RunSqlQueryReturn(StrSql, 1)
            tmpEnteredRecordCount = 1
            Do While Not StockMst.EOF
                ' reportAbort is checked before each record, so setting it elsewhere stops the
                ' report between rows and jumps to the exit steps.
                If reportAbort = True Then GoTo End_Cmd
                ' Progress is the share of records read so far. With 50 records, the 10th gives 10
                ' / 50 * 100 = 20, and the 50th gives 100.
                PrgressBar.Value = (tmpEnteredRecordCount / StockMst.RecordCount) * 100
                tmpEnteredRecordCount = tmpEnteredRecordCount + 1
                ' Every slot is blanked first, so optional cells left unset in this pass show
                ' empty rather than the previous record's values.
                For I = 0 To MastList.Columns.Count - 1
                    ArrLst(I) = ""
                Next
                ' The voucher date is shown in ADBS form or as dd-MM-yyyy, matching the period in
                ' the header.
                If Comp_CompanyDateType = CompDateType_ADBS Then
                    ArrLst(0) = funConvertADBSDate(StockMst.Fields("dated").Value)
                Else
                    ArrLst(0) = Format(StockMst.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ArrLst(1) = Trim(StockMst.Fields("vchno").Value)
                ' The numeric voucher type is shown as its short name.
                ArrLst(2) = objMasterServices.Vchtype2ShortName(StockMst.Fields("vchtype").Value)
                ArrLst(3) = StockMst.Fields("pname").Value
                ' T starts after the fixed columns. Everything from here on is placed by advancing
                ' T, so optional columns shift the later cells correctly.
                T = 4
                ArrLst(T) = StockMst.Fields("Iname").Value
                T = T + 1
                ' The material centre cell exists only when Item(1) is "Y". A Null mcname is shown
                ' blank, and T advances in both branches to keep alignment.
                If ReportFilters.Item(1) = "Y" Then
                    If IsDBNull(StockMst.Fields("mcname").Value) Then
                        ArrLst(T) = ""
                        T = T + 1
                    Else
                        ArrLst(T) = StockMst.Fields("mcname").Value
                        T = T + 1
                    End If
                End If
                ' Copies para1 to paraN into the P columns, in the order the captions were added,
                ' for N equal to the configured count.
                For ParaNo As Integer = 1 To ParaMstRst.Fields("numberofparameter").Value
                    ArrLst(T) = StockMst.Fields("para" & ParaNo).Value
                    T = T + 1
                Next
                ' A Null qty1 leaves both quantity cells blank. Otherwise exactly one of them is
                ' filled: qty1 7 gives Challan 7.00 and a blank Adj., while qty1 -3.5 gives a
                ' blank Challan and Adj. 3.50, each rounded with Sgn_F2 to two places.
                If Not IsDBNull(StockMst.Fields("qty1").Value) Then
                    If StockMst.Fields("qty1").Value >= 0 Then
                        ArrLst(T) = Sgn_F2(CDbl(StockMst.Fields("qty1").Value), 2)
                        ' A blank footer slot is set to 0 before adding, so CDbl can read it.
                        ' Totals are kept by column index, so each footer figure sits under the
                        ' column it sums.
                        If Len(Trim(Throw_Total_Footer(T))) = 0 Then Throw_Total_Footer(T) = 0
                        Throw_Total_Footer(T) = Sgn_F2(CDbl(Throw_Total_Footer(T)) + CDbl(StockMst.Fields("qty1").Value), 2)
                        T = T + 1
                    Else
                        ArrLst(T) = ""
                        T = T + 1
                    End If
                    ' The sign is flipped before both display and total, so the Adj. Qty. column
                    ' and its footer hold positive figures.
                    If StockMst.Fields("qty1").Value < 0 Then
                        ArrLst(T) = Sgn_F2(CDbl(StockMst.Fields("qty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(T))) = 0 Then Throw_Total_Footer(T) = 0
                        Throw_Total_Footer(T) = Sgn_F2(CDbl(Throw_Total_Footer(T)) + CDbl(StockMst.Fields("qty1").Value * -1), 2)
                        T = T + 1
                    Else
                        ArrLst(T) = ""
                        T = T + 1
                    End If
                Else
                    ' Both quantity cells stay empty for a Null qty1, but T still moves past both
                    ' so that Unit lands in its own column.
                    ArrLst(T) = ""
                    T = T + 1
                    ArrLst(T) = ""
                    T = T + 1
                End If
                ' Unit follows the two quantity cells, matching the column order.
                ArrLst(T) = StockMst.Fields("unit").Value
                T = T + 1
                If ReportFilters.Item(8) = "Y" Then
                    ' Rows with negative qty1 take their price from the method 1 totals: amt 500
                    ' and opqty 10 give price 50.00, and with qty1 -4 the amount is 50 * 4 =
                    ' 200.00. That amount is added to the Amount total.
                    If StockMst.Fields("qty1").Value < 0 Then
                        ArrLst(T) = Sgn_F2(CDbl(StockMst.Fields("amt").Value / StockMst.Fields("opqty").Value), 2)
                        T = T + 1
                        ArrLst(T) = Sgn_F2(CDbl((StockMst.Fields("amt").Value / StockMst.Fields("opqty").Value) * (StockMst.Fields("qty1").Value * -1)), 2)
                        If Len(Trim(Throw_Total_Footer(T))) = 0 Then Throw_Total_Footer(T) = 0
                        Throw_Total_Footer(T) = Sgn_F2(CDbl(Throw_Total_Footer(T)) + CDbl((StockMst.Fields("amt").Value / StockMst.Fields("opqty").Value) * (StockMst.Fields("qty1").Value * -1)), 2)
                        T = T + 1
                    Else
                        ' Rows with non-negative qty1 take price as amt / qty1 and show amt itself
                        ' as the amount. For example, amt 500 and qty1 10 give price 50.00 and
                        ' amount 500.00.
                        ArrLst(T) = Sgn_F2(CDbl((StockMst.Fields("amt").Value / StockMst.Fields("qty1").Value)), 2)
                        T = T + 1
                        ArrLst(T) = Sgn_F2(CDbl(StockMst.Fields("amt").Value), 2)
                        ' Only the Amount column is totalled. Price cells never change
                        ' Throw_Total_Footer.
                        If Len(Trim(Throw_Total_Footer(T))) = 0 Then Throw_Total_Footer(T) = 0
                        Throw_Total_Footer(T) = Sgn_F2(CDbl(Throw_Total_Footer(T)) + CDbl(StockMst.Fields("amt").Value), 2)
                        T = T + 1
                    End If
                End If
                ' The ListViewItem is built from the whole array, so its subitems follow the
                ' column order set above.
                List1 = New ListViewItem(ArrLst)
                ' Tag packs vchcode, series and vchtype separated by semicolons, with a trailing
                ' semicolon, so a handler can split the parts back out of a selected row.
                List1.Tag = StockMst.Fields("Vchcode").Value & ";" & StockMst.Fields("series").Value & ";" & StockMst.Fields("vchtype").Value & ";"
                MastList.Items.Add(List1)
                StockMst.MoveNext()
            Loop
            ' Moves to the next configuration row. The next pass adds its columns after the
            ' existing ones and appends its rows to the same list.
            ParaMstRst.MoveNext()
        Loop
' End_Cmd is reached from the early exit when a reload is skipped, from an abort inside the row
' loop, and by falling through after the last configuration row.
End_Cmd:
        ' Both flags are set to True on exit. A later run's row loop stops at its first record if
        ' reportAbort is still True when that run starts.
        tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
    End Sub
    ' The date filters reach the report as Gregorian dates, so the range needs no conversion.
    Private Function ADBSDateConversion(ByVal value As Date) As Date
        Return value
    End Function
End Class
